''' <summary>
''' A label variable in a cell of the table view, in the Light and Dark themes.
''' </summary>
Partial Public Class LabelInputView2

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
