Imports System.IO
Imports System.Reflection
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    ''' <summary>
    ''' The main window's view: the view assembly beside ProfileEditor.exe, which its view factory scans, has a view
    ''' of the application presenter; the presenter holds the ribbon's menus and command tabs and the active mode's
    ''' presenter. Under Mono (no WPF) the factory's scan of that assembly stops at its WPF-only types, and nothing is drawn.
    ''' </summary>
    <Fact>
    Public Sub MainWindowViewShowsTheMenusAndTheActiveMode()
        Dim application = StartEditor()
        application.ActivateProfileEditorMode(CopyOfProfile("Sample.cwpx"))
        Dim presenter = Assert.IsType(Of ApplicationPresenter)(application.Presenter)

        Dim views = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolbeLia.Wpf.ProfileEditor.UserInterface.dll"))
        Dim viewType = views.GetType("SolbeLia.Wpf.ProfileEditor.UserInterface.ApplicationView", True)

        Assert.True(GetType(IView).IsAssignableFrom(viewType))
        Assert.Contains(viewType.GetCustomAttributes(Of RepresentsAttribute)(), Function(a) a.PresenterType Is GetType(ApplicationPresenter))
        Assert.Same(application.ActiveMode.Presenter, presenter.ActiveModePresenter)
        Assert.NotEmpty(presenter.ApplicationMenu.Children)
        Assert.NotEmpty(presenter.CommandTabs.Children.OfType(Of ProfileEditorModeMenuItem)())
    End Sub

    ''' <summary>
    ''' The application menu's recent files are the editor mode's: the opened profile is told to them (as the ribbon
    ''' records it), and a recent file opens in the editor.
    ''' </summary>
    <Fact>
    Public Sub RecentFilesOfTheApplicationMenuAreTheEditorModes()
        Dim application = StartEditor()
        Dim opened As New List(Of String)
        AddHandler CType(application.Presenter, ApplicationPresenter).PropertyChanged,
            Sub(sender, e) If e.PropertyName = "RecentFiles" Then CType(sender, ApplicationPresenter).RecentFiles.NotifyDocumentOpened = AddressOf opened.Add
        Dim first = CopyOfProfile("Sample.cwpx")
        application.ActivateProfileEditorMode(first)
        Dim recentFiles = CType(application.Presenter, ApplicationPresenter).RecentFiles
        Dim other = CopyOfProfile("Print.cwpx")

        recentFiles.OpenDocument(other)

        Assert.IsType(Of ProfileEditorModeRecentFilesPresenter)(recentFiles)
        Assert.Equal({first, other}, opened)
        Assert.Equal(other, CType(application.ActiveMode, ProfileEditorMode).Profile.FullPath)
    End Sub

    ''' <summary>
    ''' ProfileEditor.exe's mode list offers the editor's modes.
    ''' </summary>
    <Fact>
    Public Sub ProgramsModeListOffersTheEditorMode()
        Dim application = StartEditor()

        Assert.Contains(GetType(ProfileEditorMode), application.AvailableModes.Select(Function(m) m.ModeType))
        Assert.Contains(GetType(HomeMode), application.AvailableModes.Select(Function(m) m.ModeType))
    End Sub

    ''' <summary>
    ''' A variable is named and typed in its editor, the generic property editor.
    ''' </summary>
    <Fact>
    Public Sub VariableIsNamedAndTypedInItsEditor()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim variable = mode.Profile.Root.Variables.AllVariables.Single(Function(v) v.Name = "Description")
        mode.Presenter.TrySetSelectedProfileSection(mode.Presenter.Root.FindPresenter(variable))
        Dim editor = Assert.IsType(Of VariableEditorPresenter)(mode.Presenter.TopLevelEditor)

        editor("Name").Value = "Weight"
        editor("DataType").Value = "Float"

        Assert.Equal("Weight", variable.Name)
        Assert.Equal(SolbeLia.ObveVik.VariableDataType.Float, variable.DataType)
    End Sub

End Class
