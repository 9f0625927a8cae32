' Always-executable command that, when run, calls CheckChildren(True) on every document presenter
' it was given.
Imports SolbeLia.Interfaces.ObveVik.CopyMode

Public Class CheckChildrenCommand
    Inherits SolbeLia.Library.CommandPresenterBase

    Private _documents As IEnumerable(Of IDocumentPresenter)

#Region "Init"

    Public Sub New(documents As IEnumerable(Of IDocumentPresenter))
        MyBase.New("Modes.CopyMode.CheckChildrenCommand")

        CanExecute = True

        _documents = documents

    End Sub

#End Region

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' The loop variable is the concrete DocumentPresenter type, so every item in the sequence
        ' must be one.
        For Each document As DocumentPresenter In _documents
            document.CheckChildren(True)
        Next

    End Sub

End Class
