''' <summary>
''' Carries the document that becomes the new context when ContextChanged is raised; the
''' parameterless constructor leaves NewContextDocument as Nothing.
''' </summary>
Public Class ContextChangedEventArgs
    Inherits EventArgs

    Public Sub New()
    End Sub

    Public Sub New(ByVal newContextDocument As IDocument)
        Me.NewContextDocument = newContextDocument
    End Sub

    Public Property NewContextDocument As IDocument
End Class
