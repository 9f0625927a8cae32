Public Partial Class PropertiesIcon32x32

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
