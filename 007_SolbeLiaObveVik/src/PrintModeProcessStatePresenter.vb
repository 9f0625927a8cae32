Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of print mode that runs the batch process over the checked rows.
    ''' </summary>
    Public Class PrintModeProcessStatePresenter
        Inherits BatchModeStatePresenter

        Private ReadOnly _modePresenter As PrintModePresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
            _modePresenter = modePresenter
        End Sub

        ''' <summary>
        ''' Before the files are processed, those open in the CAD session are closed as the print
        ''' mode's CloseDocumentBehavior says, after asking when it says so. True when the user
        ''' keeps them open, which stops the batch.
        ''' </summary>
        Public Function RunPreProcessTask(token As CancellationToken, files As IEnumerable(Of FileInfo)) As Boolean
            Dim mode = DirectCast(_modePresenter.Mode, DocumentManagerMode)
            Dim section = TryCast(mode.ModeSection, PrintModeSection)
            If section Is Nothing OrElse token.IsCancellationRequested Then Return False
            Dim behavior = section.CloseDocumentBehavior
            If behavior = CloseDocumentBehavior.DoNothing Then Return False
            Dim context = TryCast(mode.DocumentContextService, IDocumentContext)
            If context Is Nothing Then Return False
            Dim openDocuments = context.GetOpenDocuments().Where(
                Function(d) files.Any(Function(f) String.Equals(f.FullName, d.FullPath, StringComparison.OrdinalIgnoreCase))).ToList()
            If openDocuments.Count = 0 Then Return False
            If behavior = CloseDocumentBehavior.PromptForClosingDocuments AndAlso
               Not New PromptForClosingDocumentsPresenter(Me, openDocuments).Show() Then Return True
            For Each document In openDocuments
                document.Close()
            Next
            Return False
        End Function

        ''' <summary>
        ''' Asks whether the open documents the batch processes may be closed.
        ''' </summary>
        Public Class PromptForClosingDocumentsPresenter
            Inherits SolbeLia.Library.PresenterBase

            Private ReadOnly _documents As IList(Of IDocument)
            Private _okCommand As CloseUserInterfaceCommand
            Private _cancelCommand As CloseUserInterfaceCommand

            Friend Sub New(parent As PrintModeProcessStatePresenter, documents As IList(Of IDocument))
                MyBase.New(parent.ServiceContainer)
                _documents = documents
            End Sub

            Public ReadOnly Property Documents As IList(Of IDocument)
                Get
                    Return _documents
                End Get
            End Property

            Public ReadOnly Property OkCommand As ICommandPresenter
                Get
                    Return _okCommand
                End Get
            End Property

            Public ReadOnly Property CancelCommand As ICommandPresenter
                Get
                    Return _cancelCommand
                End Get
            End Property

            ''' <summary>
            ''' Shows the question in a modal dialog; True when the user agreed.
            ''' </summary>
            Friend Function Show() As Boolean
                Dim factory = ServiceContainer?.GetService(Of IUserInterfaceFactory)()
                Dim dialog = factory?.CreateUserInterface(UserInterfaceType.Dialog)
                If dialog Is Nothing Then Return False
                _okCommand = New CloseUserInterfaceCommand(ServiceContainer, dialog) With {.DialogResult = True}
                _cancelCommand = New CloseUserInterfaceCommand(ServiceContainer, dialog) With {.DialogResult = False}
                dialog.View = CreateView()
                Return dialog.Show(True).GetValueOrDefault()
            End Function

        End Class

    End Class

End Namespace
