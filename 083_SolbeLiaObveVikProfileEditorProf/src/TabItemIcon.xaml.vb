Partial Public Class TabItemIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 4*:2* rows split 16 pixels into 10.67 and 5.33, and the image uses row 0.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
