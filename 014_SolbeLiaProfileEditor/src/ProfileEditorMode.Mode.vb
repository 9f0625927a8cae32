Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' The mode that edits one profile: it opens the profile given on activation (or starts a new one),
''' holds it while it is edited and saves it.
''' </summary>
<Global.SolbeLia.Interfaces.Application.ModeAttribute()>
Public Class ProfileEditorMode
    Inherits Mode

    Private WithEvents _profile As Profile
    Private _targetFeatureRef As String
    Private _suppressValidation As Integer
    Private _recentFiles As ProfileEditorModeRecentFilesPresenter

    Public Sub New(application As IApplication)
        MyBase.New(application)
        MyBase.Presenter = New ProfileEditorModePresenter(Me)
    End Sub

    Public Shadows ReadOnly Property Application As Application
        Get
            Return CType(MyBase.Application, Application)
        End Get
    End Property

    Public Shadows ReadOnly Property Presenter As ProfileEditorModePresenter
        Get
            Return CType(MyBase.Presenter, ProfileEditorModePresenter)
        End Get
    End Property

    ''' <summary>
    ''' The profile being edited; Nothing until the mode is activated.
    ''' </summary>
    Public ReadOnly Property Profile As Profile
        Get
            Return _profile
        End Get
    End Property

    ''' <summary>
    ''' The id of the user-defined feature that new sections are created in.
    ''' </summary>
    Public Property TargetFeatureRef As String
        Get
            Return _targetFeatureRef
        End Get
        Set(value As String)
            If _targetFeatureRef <> value Then
                _targetFeatureRef = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TargetFeatureRef)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' True while a SuppressValidation scope is open.
    ''' </summary>
    Friend ReadOnly Property IsValidationSuppressed As Boolean
        Get
            Return _suppressValidation > 0
        End Get
    End Property

    ''' <summary>
    ''' Activated with a profile file name the mode opens that profile; without one it starts a new
    ''' profile. The application menu's recent files are this mode's from then on.
    ''' </summary>
    Public Overrides Sub Activate(parameters As Object())
        MyBase.Activate()
        CType(Application.Presenter, ApplicationPresenter).RecentFiles = RecentFiles
        Dim fileName As String = Nothing
        If parameters IsNot Nothing AndAlso parameters.Length > 0 Then fileName = TryCast(parameters(0), String)
        If String.IsNullOrEmpty(fileName) Then
            Dim created = New Profile(Application)
            created.Load(created.Document.CreateReader())
            SetProfile(created)
        Else
            OpenProfile(fileName)
        End If
    End Sub

    Public Overrides Sub Activate()
        Activate(Nothing)
    End Sub

    Public Overrides Function CreateCommandTabs() As IMenuItemPresenter
        Dim tabs = MyBase.CreateCommandTabs()
        Dim tab = New ProfileEditorModeMenuItem(tabs, Me)
        tabs.Children.Add(tab)
        Dim fileGroup = New ProfileEditorModeMenuItem(tab)
        tab.Children.Add(fileGroup)
        fileGroup.Children.Add(New SaveProfileCommand(fileGroup))
        fileGroup.Children.Add(New SaveProfileAsCommand(fileGroup))
        fileGroup.Children.Add(New OpenProfileFolderCommand(fileGroup))
        fileGroup.Children.Add(New OpenCacheFolderCommand(fileGroup))
        fileGroup.Children.Add(New RebuildProfileCommand(fileGroup))
        fileGroup.Children.Add(New FindCommand(fileGroup))
        fileGroup.Children.Add(New ClearFindResultsCommand(fileGroup))
        Return tabs
    End Function

    Public Overrides Function GetService(Of T As Class)() As T
        For Each service In New Object() {Presenter, SectionPresenterFactory.Instance, _profile, _recentFiles}
            If service IsNot Nothing AndAlso GetType(T).IsAssignableFrom(service.GetType()) Then Return CType(service, T)
        Next
        Return MyBase.GetService(Of T)()
    End Function

    ''' <summary>
    ''' Loads the profile file and shows it in the tree; it is added to the recent files.
    ''' </summary>
    Public Sub OpenProfile(fileName As String)
        UsageProxy.ProfileEditor.Application.OpenProfile(fileName)
        Dim loaded = New Profile(Application)
        loaded.Load(fileName)
        SetProfile(loaded)
        RecentFiles.NotifyDocumentOpened?.Invoke(fileName)
        RecentFiles.SaveSettings()
    End Sub

    Private Sub SetProfile(profile As Profile)
        OnPropertyChanging(NameOf(Me.Profile))
        _profile = profile
        _targetFeatureRef = Nothing
        ProfileEditorAdapter.Initialize(Function() _profile,
                                        AddressOf Presenter.RequestEditorForNewSection,
                                        Function() New Action(AddressOf _profile.MarkAsDirty))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Profile)))
        Presenter.LoadProfile()
    End Sub

    Private Sub OnPropertyChanging(propertyName As String)
    End Sub

    ''' <summary>
    ''' The file commands follow the profile's unsaved changes.
    ''' </summary>
    Private Sub Profile_HasChangesChanged(sender As Object, e As EventArgs) Handles _profile.HasChangesChanged
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Profile.HasChanges)))
    End Sub

    Friend ReadOnly Property RecentFiles As ProfileEditorModeRecentFilesPresenter
        Get
            If _recentFiles Is Nothing Then _recentFiles = New ProfileEditorModeRecentFilesPresenter(Me)
            Return _recentFiles
        End Get
    End Property

    Public Sub SaveProfile()
        _profile.Save()
    End Sub

    ''' <summary>
    ''' Asks for a file name and saves the profile under it; a cancelled dialog saves nothing.
    ''' </summary>
    Public Sub SaveProfileAs()
        Dim fileName As String = Nothing
        Dispatcher.Invoke(Sub()
                              Dim dialog As New Microsoft.Win32.SaveFileDialog With {
                                  .Filter = "Profile (*.xml)|*.xml|All files (*.*)|*.*",
                                  .FileName = _profile.FileName}
                              If dialog.ShowDialog() = True Then fileName = dialog.FileName
                          End Sub)
        If String.IsNullOrEmpty(fileName) Then Return
        _profile.SaveAs(fileName)
        RecentFiles.NotifyDocumentOpened?.Invoke(fileName)
        RecentFiles.SaveSettings()
    End Sub

    Public Sub OpenProfileFolder()
        Process.Start(_profile.DirectoryName)
    End Sub

    Public Sub OpenCacheFolder()
        Process.Start(Path.GetDirectoryName(_profile.DatabaseFileName))
    End Sub

    ''' <summary>
    ''' Rebuilds the profile and the tree, then validates the sections.
    ''' </summary>
    Public Sub Rebuild()
        Presenter.Rebuild(CancellationToken.None, True)
    End Sub

    ''' <summary>
    ''' Selects the first section whose find text contains the text; no text or no match selects
    ''' nothing.
    ''' </summary>
    Public Sub FindSections(text As String)
        If String.IsNullOrEmpty(text) Then Return
        Dim found = _profile.Root.AllSections.FirstOrDefault(
            Function(s) s.FindContent IsNot Nothing AndAlso s.FindContent.IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0)
        If found IsNot Nothing Then Presenter.GotoSelectedProfileSection(found)
    End Sub

    ''' <summary>
    ''' The feature that a new section made for the given section goes into: the current target
    ''' feature, or Nothing when none is set.
    ''' </summary>
    ''' <summary>
    ''' Makes a new variable in the profile's default variable group, in the feature new sections go
    ''' to, for the section that asks for it.
    ''' </summary>
    Public Function CreateNewVariableSection(section As ProfileSection, where As CreateNewSection) As VariableSection
        Using SuppressValidation()
            Dim added = _profile.Root.Variables.DefaultGroup.AddChild(Of VariableSection)(Function() GetDefaultTargetFeature(section), Nothing, Nothing)
            added.CreateChildren()
            Return added
        End Using
    End Function

    Public Function GetDefaultTargetFeature(section As ProfileSection) As UserDefinedFeatureSection
        If String.IsNullOrEmpty(_targetFeatureRef) Then Return Nothing
        Return TryCast(_profile.Root.FindChild(_targetFeatureRef, False), UserDefinedFeatureSection)
    End Function

    ''' <summary>
    ''' No validation is queued until the returned scope is disposed.
    ''' </summary>
    Public Function SuppressValidation() As IDisposable
        Interlocked.Increment(_suppressValidation)
        Return New ValidationScope(Me)
    End Function

    Private NotInheritable Class ValidationScope
        Implements IDisposable

        Private _mode As ProfileEditorMode

        Public Sub New(mode As ProfileEditorMode)
            _mode = mode
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _mode IsNot Nothing Then
                Interlocked.Decrement(_mode._suppressValidation)
                _mode = Nothing
            End If
        End Sub
    End Class

End Class

''' <summary>
''' A command of the file group: it works on the mode's profile, and its state follows the profile.
''' </summary>
Public Class FileGroupMenuItem
    Inherits ProfileEditorModeMenuItem

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)
        UpdateState()
    End Sub

    Public ReadOnly Property Profile As Profile
        Get
            Return Mode.Profile
        End Get
    End Property

    Protected Overrides Sub Mode_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        MyBase.Mode_PropertyChanged(sender, e)
        UpdateState()
    End Sub

    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()
        If Profile Is Nothing Then CanExecute = False
    End Sub

End Class
