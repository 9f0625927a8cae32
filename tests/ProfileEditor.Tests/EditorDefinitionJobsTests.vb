Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    ''' <summary>
    ''' The file name editor shows a part's stored use-parent-value flag, and the parts added and
    ''' deleted in its list reach the definition.
    ''' </summary>
    <Fact>
    Public Sub FileNameEditorKeepsStoredFlagAndWritesListToDefinition()
        DispatcherContext.Patch()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim definition = mode.Profile.Root.FileNames.AddChild(Of FileNameDefinitionSection)()
        definition.AddChild(Of VariableValueSection)().UseParentValueWhenEmpty = True
        mode.Rebuild()
        mode.Presenter.TrySetSelectedProfileSection(mode.Presenter.Root.FindPresenter(definition))
        Dim editor = Assert.IsType(Of FileNameDefinitionEditorPresenter)(mode.Presenter.TopLevelEditor)
        Dim parameter = Assert.IsType(Of ParameterPresenter)(Assert.Single(editor.Elements))
        Assert.True(parameter.UseParentValueWhenEmpty)

        editor.CreateNewDefinitionElement.ContextMenu.Children.OfType(Of AddStringMenuItem)().Single().Execute(Nothing)
        parameter.DeleteCommand.Execute(Nothing)

        Assert.IsType(Of StringLiteralSection)(Assert.Single(definition.Elements))
    End Sub

End Class
