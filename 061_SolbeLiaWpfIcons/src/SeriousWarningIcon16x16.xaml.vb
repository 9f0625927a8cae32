' Partial class; its constructor builds the visual content from the paired XAML.
Public Partial Class SeriousWarningIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
