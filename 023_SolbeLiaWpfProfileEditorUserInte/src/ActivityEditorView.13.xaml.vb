''' <summary>
''' Constructs the view and loads its XAML-defined controls through InitializeComponent.
''' </summary>
Public Class ActivityEditorView
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
