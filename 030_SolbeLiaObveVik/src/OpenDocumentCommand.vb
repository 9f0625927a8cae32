' Opens and rebuilds, for each document presenter it holds, either the original or the copied
' document. The choice is fixed at construction. The same flag also picks the localization key, so
' the two variants differ in their label.
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.ObveVik.CopyMode

Public Class OpenDocumentCommand
    Inherits SolbeLia.Library.CommandPresenterBase

    Private _openOriginal As Boolean
    Private _documents As IEnumerable(Of IDocumentPresenter)

#Region "Init"

    Public Sub New(documents As IEnumerable(Of IDocumentPresenter), openOriginalDocument As Boolean)
        ' The base constructor runs before any field is set, so a shared function derives the key
        ' from the argument.
        MyBase.New(GetLocalizationPath(openOriginalDocument))

        _documents = documents
        _openOriginal = openOriginalDocument
    End Sub

    Private Shared Function GetLocalizationPath(openOriginal As Boolean) As String
        If openOriginal Then
            Return "Modes.CopyMode.OpenOriginalDocumentCommand"
        Else
            Return "Modes.CopyMode.OpenCopiedDocumentCommand"
        End If
    End Function

#End Region

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim document As Interfaces.Cad.IDocument
        For Each presenter As DocumentPresenter In _documents
            ' Reset on each pass so that a presenter with no copy does not reopen the previous
            ' presenter's document.
            document = Nothing

            If _openOriginal Then
                document = presenter.OriginalDocument
            ElseIf presenter.CopiedDocument IsNot Nothing Then 'Only open copied document if it has been created
                document = presenter.CopiedDocument
            End If

            If document IsNot Nothing Then
                document.Open()
                document.Rebuild(True)
            End If
        Next
    End Sub

End Class
