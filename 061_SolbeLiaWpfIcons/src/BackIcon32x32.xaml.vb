' Partial class whose constructor only loads its paired XAML markup through InitializeComponent.
Public Partial Class BackIcon32x32

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
