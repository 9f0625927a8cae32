' The drag-and-drop enums live in PresentationCore, which the tests can't name here: the drop is asked late-bound.
Option Strict Off

Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub AddMenusAddMaterialListAndVariable()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim materialLists = mode.Profile.Root.Lists.MaterialLists
        Dim group = mode.Profile.Root.Variables.AllVariables.Single().Parent

        mode.Presenter.Root.FindPresenter(materialLists).InternalCreateContextMenu().Children.OfType(Of AddMaterialListMenuItem)().Single().Execute(Nothing)
        Dim groupMenu = mode.Presenter.Root.FindPresenter(group).InternalCreateContextMenu()
        Assert.DoesNotContain(groupMenu.Children, Function(item) item.GetType() Is GetType(AddChildSectionMenuItem(Of VariableSection)))
        groupMenu.Children.OfType(Of AddVariableMenuItem)().Single().Execute(Nothing)

        Dim list = Assert.Single(materialLists.Children.OfType(Of MaterialListSection)())
        Assert.Equal(4, list.Children.Count())
        Assert.NotNull(mode.Presenter.Root.FindPresenter(list))
        Dim added = mode.Profile.Root.Variables.AllVariables.Single(Function(v) v.Name <> "Description")
        Assert.Same(group, added.Parent)
        Assert.NotNull(mode.Presenter.Root.FindPresenter(added))
    End Sub

    ''' <summary>
    ''' A group box's add-text-input menu makes the input and its variable, which gets one type.
    ''' </summary>
    <Fact>
    Public Sub AddTextInputGivesTheNewVariableOneType()
        Dim mode = OpenInEditor(CopyOfProfile("CleanUp.cwpx"))
        Dim screens = mode.Profile.Root.Features.Children.OfType(Of UserDefinedFeatureSection)().Single(Function(f) f.Name = "Screens")
        mode.TargetFeatureRef = screens.Id
        Dim userMode = mode.Profile.Root.AllSections.OfType(Of UserDefinedModeSection)().Single()
        Dim groupBox = userMode.UserInterfaces.AddChild(Of UserInterfaceSection)(Function() screens).AddChild(Of GroupBoxSection)(Function() screens)
        mode.Rebuild()

        mode.Presenter.Root.FindPresenter(groupBox).InternalCreateContextMenu().Children.OfType(Of AddVariableInputMenuItem)().First().Execute(Nothing)

        Dim input = Assert.Single(groupBox.Children.OfType(Of VariableInputSection)())
        Assert.Single(input.Variable.Children.OfType(Of VariableTypeSection)())
    End Sub

    <Fact>
    Public Sub VariableDropsOntoVariableGroupOnly()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim variable = mode.Profile.Root.Variables.AllVariables.Single()
        Dim dragged = mode.Presenter.Root.FindPresenter(variable)
        Dim group As Object = mode.Presenter.Root.FindPresenter(variable.Parent)
        Dim materialLists As Object = mode.Presenter.Root.FindPresenter(mode.Profile.Root.Lists.MaterialLists)
        Const Move = 2

        Assert.Equal(Move, CInt(group.CanDrop(dragged, Move, 0)))
        Assert.Equal(0, CInt(materialLists.CanDrop(dragged, Move, 0)))
    End Sub

    ''' <summary>
    ''' A feature dragged with Shift onto another folder goes into it, and its node shows once, in that folder.
    ''' </summary>
    <Fact>
    Public Sub FeatureDraggedIntoAnotherFolderShowsOnceThere()
        Dim mode = OpenInEditor(CopyOfProfile("CleanUp.cwpx"))
        Dim folders = mode.Profile.Root.Features.Children.OfType(Of UserDefinedFeatureSection)().ToArray()
        Dim feature = folders(0).Children.OfType(Of CreateSectionFeatureSection)().Last()
        Dim source = mode.Presenter.Root.FindPresenter(folders(0))
        Dim target As Object = mode.Presenter.Root.FindPresenter(folders(1))
        Assert.Equal(2, source.Children.Count)
        Const Move = 2, Shift = 4

        target.Drop(mode.Presenter.Root.FindPresenter(feature), Move, Shift)
        mode.Application.RunPendingTasks()

        Assert.Same(target, Assert.Single(AllPresenters(mode.Presenter.Root).Where(Function(p) p.Section Is feature)).Parent)
        Assert.Same(folders(1), feature.Parent)
    End Sub

End Class
