''' <summary>
''' A text variable in a cell of the table view, in the Light and Dark themes.
''' </summary>
Partial Public Class TextInputView2

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
