' Stands in for System.Windows.Clipboard of WPF's PresentationCore where the runtime has no WPF (Mono): the
' clipboard holds the text set on it and hands it back.
Namespace System.Windows

    Public NotInheritable Class Clipboard

        Private Shared _text As String = String.Empty

        Private Sub New()
        End Sub

        Public Shared Sub SetText(text As String)
            If text Is Nothing Then Throw New ArgumentNullException("text")
            _text = text
        End Sub

        Public Shared Function GetText() As String
            Return _text
        End Function

    End Class

End Namespace
