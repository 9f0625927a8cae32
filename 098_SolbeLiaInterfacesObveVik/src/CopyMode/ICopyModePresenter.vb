' Defines the copy operations and the copy mode presenter contract. The user picks an operation
' and a target directory. The presenter exposes the documents with a selected subset, their
' parameters, and commands to generate numbers, check children, open the original or copied
' document and show tasks. Message and Progress are read-only, so status flows only from presenter
' to view.
Namespace CopyMode
Public Enum CopyOperation
    Copy
    Move
    Rename
    UpdateParameters
    CopyAndAdd
    CopyAndReplace
    Replace
End Enum

Public Interface ICopyModePresenter
    Inherits Application.IPresenter
    Property OperationToPerform() As CopyOperation
    Property TargetDirectoryName() As String
    ReadOnly Property Message() As String
    ReadOnly Property Progress() As Double
    ReadOnly Property Documents() As DocumentPresenterCollection
    ''' <summary>
    ''' Uses the same collection type as Documents, so the indexer by CAD document also works on the
    ''' selection.
    ''' </summary>
    ReadOnly Property SelectedDocuments() As DocumentPresenterCollection
    ReadOnly Property DocumentParameters() As DocumentParameterPresenterCollection
    ReadOnly Property GenerateNewNumbersCommand() As Application.ICommandPresenter
    ReadOnly Property CheckChildrenCommand() As Application.ICommandPresenter
    ReadOnly Property OpenOriginalDocumentCommand() As Application.ICommandPresenter
    ReadOnly Property OpenCopiedDocumentCommand() As Application.ICommandPresenter
    ReadOnly Property ShowTasksCommand() As Application.ICommandPresenter
End Interface
End Namespace
