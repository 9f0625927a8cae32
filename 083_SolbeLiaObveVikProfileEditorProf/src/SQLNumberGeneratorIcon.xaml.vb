Partial Public Class SQLNumberGeneratorIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 7*:9* columns split the 16-pixel width into exactly 7 and 9 pixels.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
