''' <summary>
''' An image (its content) with a text.
''' </summary>
Public Class ImageTextBlock
    Inherits ContentControl

    Public Shared ReadOnly TextProperty As DependencyProperty =
        DependencyProperty.Register("Text", GetType(String), GetType(ImageTextBlock))

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

End Class
