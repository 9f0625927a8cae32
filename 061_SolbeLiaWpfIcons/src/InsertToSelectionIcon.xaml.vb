' The constructor builds this control's elements from its companion XAML file, nothing more.
Public Partial Class InsertToSelectionIcon

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
