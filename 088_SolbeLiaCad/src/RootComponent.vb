''' <summary>
''' Component built with Nothing as the base constructor's second argument, from a document and
''' configuration plus, in the second overload, selection info.
''' </summary>
Public Class RootComponent
    Inherits Component
    Public Sub New(ByVal referencedDocument As Document, ByVal referencedConfiguration As Configuration)
        MyBase.New(referencedDocument, Nothing, referencedConfiguration)
    End Sub
    Public Sub New(ByVal referencedDocument As Document, ByVal referencedConfiguration As Configuration, ByVal info As SolbeLia.Interfaces.ISelectionInfo)
        MyBase.New(referencedDocument, Nothing, referencedConfiguration, info)

    End Sub
End Class
