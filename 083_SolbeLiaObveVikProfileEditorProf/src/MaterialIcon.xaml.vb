Partial Public Class MaterialIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 64x64 image is shifted up 4 units inside a 16x16 control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
