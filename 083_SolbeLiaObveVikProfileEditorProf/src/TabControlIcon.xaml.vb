Partial Public Class TabControlIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 16x16 image is shifted 0.0625 units to the right and down.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
