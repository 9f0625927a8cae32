''' <summary>
''' Names the program and its version.
''' </summary>
Partial Public Class AboutWindow

    Public Sub New()
        InitializeComponent()
        Dim info = My.Application.Info
        ProductTextBlock.Text = String.Format("{0} {1}", info.ProductName, info.Version)
    End Sub

End Class
