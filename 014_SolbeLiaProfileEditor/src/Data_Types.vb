' Concrete editor presenters that bind the generic EditorPresenter and ListEditorPresenter bases
' to specific section types. The two connection presenters let base initialization finish and then
' call Update on their view model. The JSON HTTP list presenter subscribes to ItemAdded before
' delegating to the base.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces
Imports SolbeLia.Library

Public Class DatabaseConnectionEditorPresenter

    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)

    Protected Overrides Async Function InitializeEditor(ByVal viewModel As DatabaseConnectionSectionPresenter) As Task

        Await MyBase.InitializeEditor(viewModel)

        viewModel.Update()

    End Function

End Class

Public Class HttpConnectionEditorPresenter

    Inherits EditorPresenter(Of HttpConnectionSectionPresenter)

    Protected Overrides Async Function InitializeEditor(ByVal viewModel As HttpConnectionSectionPresenter) As Task

        Await MyBase.InitializeEditor(viewModel)

        viewModel.Update()

    End Function

End Class

Public Class JsonHttpListEditorPresenter

    Inherits ListEditorPresenter(Of JsonHttpListSection)

    Protected Overrides Async Function InitializeEditor(ByVal viewModel As SectionListPresenter(Of JsonHttpListSection)) As Task

        ' The handler is attached before base initialization, so it is already registered when
        ' that runs.
        AddHandler viewModel.ItemAdded,
            Async Sub(ByVal sender As SectionListPresenter(Of JsonHttpListSection), ByVal args As SectionListPresenterEventArgs(Of JsonHttpListSection))
                Await sender.ShowEditorAsync(args.Item)
                ' After the editor await returns, the addition is cancelled if the item still
                ' reports IsNew; otherwise Cancel becomes False.
                args.Cancel = args.Item.IsNew
            End Sub

        Await MyBase.InitializeEditor(viewModel)

    End Function

End Class

''' <summary>
''' This class and the next add nothing, so they keep the base list-editor behaviour for their
''' section types.
''' </summary>
Public Class QueryListEditorPresenter

    Inherits ListEditorPresenter(Of QueryListSection)

End Class

Public Class TextFileListEditorPresenter

    Inherits ListEditorPresenter(Of TextFileSection)

End Class
