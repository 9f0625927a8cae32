Partial Public Class SQLNumberGeneratorIcon2
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' A 32x16 image is offset left 0.3125 and up 1 over a white background.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
