' Only loads its companion XAML through InitializeComponent when an instance is created.
Public Partial Class RunSelectedIcon

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
