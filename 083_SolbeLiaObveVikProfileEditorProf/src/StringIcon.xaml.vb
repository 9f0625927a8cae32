Partial Public Class StringIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The stringicon.png image is moved up 3 units inside the 16x16 control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
