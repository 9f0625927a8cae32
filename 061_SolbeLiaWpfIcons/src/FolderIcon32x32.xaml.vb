' Only the constructor exists here, loading elements declared in the paired XAML.
Public Partial Class FolderIcon32x32

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
