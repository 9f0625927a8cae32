Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub MoveToNewFolderAddsUserDefinedFeatureHoldingTheFeatures()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim features = mode.Profile.Root.Features
        Dim node = mode.Presenter.Root.FindPresenter(features)
        ' The Features node expanded: the tree has read its children.
        Assert.Equal(3, node.Children.Count)

        node.InternalCreateContextMenu().Children.OfType(Of MoveToNewFolderMenuItem)().Single().Execute(Nothing)

        Dim folder = Assert.IsType(Of UserDefinedFeatureSection)(Assert.Single(features.Children))
        Assert.Equal(3, folder.Children.OfType(Of CreateSectionFeatureSection)().Count())
        Dim folderNode = Assert.Single(node.Children)
        Assert.Same(folder, folderNode.Section)
        Assert.Equal(3, folderNode.Children.Count)
        Assert.Contains("Description", mode.Profile.Root.Variables.AllVariables.Select(Function(v) v.Name))
    End Sub

End Class
