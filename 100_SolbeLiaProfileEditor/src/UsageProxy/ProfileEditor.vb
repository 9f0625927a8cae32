' Routes usage tracking for the profile editor through one shared UsageRecorder. The outer class
' opens and closes a recording session under a fixed product key. Each nested class is a
' disposable scope: constructing it enters a named state on that recorder, and disposing it
' disposes the handle the recorder returned. Most nested classes also offer shared methods that
' record named events, which need no open scope. Every call reaches the same recorder instance, so
' sessions, states and events from all of these classes end up in one stream.
Imports System.Runtime.InteropServices

Namespace UsageProxy
Public Class ProfileEditor

    ' Identifies the product in the usage recording database
    Const ProductKey = "d2e94e2f-028e-484f-a738-9c0e23149064"

    ''' <summary>
    ''' Created by the shared field initializer before the class is first used, and shared by the
    ''' outer and nested classes, because nested classes can read the outer class's private shared
    ''' members. There is one instance per application domain, so every caller records into the same
    ''' object.
    ''' </summary>
    Private Shared _usageRecorder As New SolbeLia.Library.UsageRecorder

    ''' <summary>
    ''' Exposes the same shared instance that the nested classes use, so outside code can call the
    ''' recorder directly without starting a second one.
    ''' </summary>
    Public Shared ReadOnly Property UsageRecorder As SolbeLia.Library.UsageRecorder
        Get
            Return _usageRecorder
        End Get
    End Property

    ''' <summary>
    ''' Adds the fixed ProductKey in front of the caller's values and turns the version into a
    ''' string, so a version of 1.2.3 is passed as "1.2.3". A version of Nothing throws a
    ''' NullReferenceException before the recorder is reached.
    ''' </summary>
    Public Shared Sub BeginSession(entryPoint As String, version As Version, hostName As String, hostVersion As String)

        _usageRecorder.BeginSession(ProductKey, entryPoint, version.ToString, hostName, hostVersion)
    End Sub

    ''' <summary>
    ''' Only forwards to the shared recorder. It takes no key, so whatever session the recorder has
    ''' open is the one it closes.
    ''' </summary>
    Public Shared Sub EndSession()

        _usageRecorder.EndSession()
    End Sub

    ''' <summary>
    ''' Scope for the application state, which also offers the application-level events: startup,
    ''' shutdown, open profile, profile opened and open cancelled.
    ''' </summary>
    Public Class Application
        Implements IDisposable

        ''' <summary>
        ''' Holds the handle returned by EnterState; disposing this scope passes the disposal on to
        ''' that handle.
        ''' </summary>
        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const ApplicationKey = "85effe9e-f0c0-4901-ab5e-456da70e70d2"

        ' Identifies events of the application in the usage recording database
        Const ApplicationStartupKey = "9c8e55fe-446a-4a96-81f4-0d86738b410c"

        ' Identifies events of the application in the usage recording database
        Const ApplicationShutdownKey = "0eb3e783-782d-4437-a2b7-0f34f59a2ff3"

        ' Identifies events of the application in the usage recording database
        Const ApplicationOpenProfileKey = "f0f3e17a-e361-40ea-b429-77bde9aab639"

        ' Identifies events of the application in the usage recording database
        Const ApplicationProfileOpenedKey = "9597af19-f179-4ea0-bad1-85055071a4de"

        ' Identifies events of the application in the usage recording database
        Const ApplicationOpenProfileCancelledKey = "0c2157b2-4f17-44e6-ae7c-bdf841cdc460"


        ''' <summary>
        ''' Enters the application state with no message: the call is EnterState(ApplicationKey,
        ''' Nothing).
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(ApplicationKey, Nothing)
        End Sub

        ''' <summary>
        ''' Same as the parameterless constructor, but attaches the caller's message to the state
        ''' entry, so New Application("cli") enters with the message "cli".
        ''' </summary>
        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(ApplicationKey, message)
        End Sub


        ''' <summary>
        ''' This is an explicit, private implementation, so code holding an Application variable
        ''' cannot call Dispose by name. The scope has to be used in a Using block or cast to
        ''' IDisposable, and the state is only left through that route.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub

        ''' <summary>
        ''' This and the other one-argument event methods below pass only their key. The one-message
        ''' and two-string overloads forward message and content in the same order, so Startup("a",
        ''' "b") becomes RecordEvent(ApplicationStartupKey, "a", "b").
        ''' </summary>
        Public Shared Sub Startup()
            _usageRecorder.RecordEvent(ApplicationStartupKey)
        End Sub

        Public Shared Sub Startup(message As String)
            _usageRecorder.RecordEvent(ApplicationStartupKey, message)
        End Sub

        Public Shared Sub Startup(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationStartupKey, message, content)
        End Sub

        ''' <summary>
        ''' Records shutdown under its own key. It does not dispose any Application scope, so a
        ''' state entered by a constructor stays open until that scope is disposed.
        ''' </summary>
        Public Shared Sub Shutdown()
            _usageRecorder.RecordEvent(ApplicationShutdownKey)
        End Sub

        Public Shared Sub Shutdown(message As String)
            _usageRecorder.RecordEvent(ApplicationShutdownKey, message)
        End Sub

        Public Shared Sub Shutdown(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationShutdownKey, message, content)
        End Sub

        ''' <summary>
        ''' Three events trace a profile open: OpenProfile when it starts, then either ProfileOpened
        ''' or OpenProfileCancelled. Callers choose which to record; nothing here enforces the
        ''' pairing.
        ''' </summary>
        Public Shared Sub OpenProfile()
            _usageRecorder.RecordEvent(ApplicationOpenProfileKey)
        End Sub

        Public Shared Sub OpenProfile(message As String)
            _usageRecorder.RecordEvent(ApplicationOpenProfileKey, message)
        End Sub

        Public Shared Sub OpenProfile(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationOpenProfileKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the key for a profile that has finished opening.
        ''' </summary>
        Public Shared Sub ProfileOpened()
            _usageRecorder.RecordEvent(ApplicationProfileOpenedKey)
        End Sub

        Public Shared Sub ProfileOpened(message As String)
            _usageRecorder.RecordEvent(ApplicationProfileOpenedKey, message)
        End Sub

        Public Shared Sub ProfileOpened(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationProfileOpenedKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the key for an open that was cancelled.
        ''' </summary>
        Public Shared Sub OpenProfileCancelled()
            _usageRecorder.RecordEvent(ApplicationOpenProfileCancelledKey)
        End Sub

        Public Shared Sub OpenProfileCancelled(message As String)
            _usageRecorder.RecordEvent(ApplicationOpenProfileCancelledKey, message)
        End Sub

        Public Shared Sub OpenProfileCancelled(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationOpenProfileCancelledKey, message, content)
        End Sub


    End Class

    ''' <summary>
    ''' Scope marking that the application runs standalone. It has no event methods, only entering
    ''' and leaving its state.
    ''' </summary>
    Public Class StandaloneApplication
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const StandaloneApplicationKey = "49ff95a1-88a9-476f-a8a7-4b8990506997"


        ''' <summary>
        ''' Enters the standalone state with a message of Nothing; the constructor below supplies
        ''' one instead.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(StandaloneApplicationKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(StandaloneApplicationKey, message)
        End Sub


        ''' <summary>
        ''' Private explicit implementation: the state is left only through a Using block or an
        ''' IDisposable cast.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class

    ''' <summary>
    ''' Scope for the command tabs, with one shared event method set per tab command: open, save,
    ''' save as, help, about, new, open profile folder, reload profile and open cache folder.
    ''' </summary>
    Public Class CommandTabs
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const CommandTabsKey = "7dee355c-f416-45fe-aa74-a9bfadafb9c6"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsOpenKey = "7ecfef08-2897-4358-a05f-e7684d9cefa5"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsSaveKey = "28d953ff-83e8-4889-9655-84d746f93a54"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsSaveAsKey = "f1badb3b-5819-403b-a717-8e6ab21182cb"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsHelpKey = "a762de0d-c425-489c-bc47-8daf26650eab"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsAboutKey = "c952b2ac-7892-4eeb-97db-25c849140ac2"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsNewKey = "d3c1434e-12a0-4a38-8fc2-fe47fa376115"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsOpenProfileFolderKey = "6b6a841b-416c-4c2a-8f18-14a78d4f84bc"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsReloadProfileKey = "248373d1-eba8-4013-890d-3c95bb0571a4"

        ' Identifies events of the applications command tabs in the usage recording database
        Const CommandTabsOpenCacheFolderKey = "ce69a11f-1629-49d1-8468-0ca532e5fb9a"


        ''' <summary>
        ''' Using New CommandTabs("ribbon") calls EnterState(CommandTabsKey, "ribbon"), and leaving
        ''' the block disposes the returned handle.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(CommandTabsKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(CommandTabsKey, message)
        End Sub


        ''' <summary>
        ''' Disposes only the state handle and touches nothing else on the recorder.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub

        ''' <summary>
        ''' Event methods need no CommandTabs instance, so a tab command can be recorded whether or
        ''' not a CommandTabs scope is open.
        ''' </summary>
        Public Shared Sub Open()
            _usageRecorder.RecordEvent(CommandTabsOpenKey)
        End Sub

        Public Shared Sub Open(message As String)
            _usageRecorder.RecordEvent(CommandTabsOpenKey, message)
        End Sub

        ''' <summary>
        ''' The content string follows the message; Open("dialog", "C:\p.xml") records the open key
        ''' with both values.
        ''' </summary>
        Public Shared Sub Open(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsOpenKey, message, content)
        End Sub

        ''' <summary>
        ''' Save and SaveAs below use separate keys, so the two commands are recorded as different
        ''' events.
        ''' </summary>
        Public Shared Sub Save()
            _usageRecorder.RecordEvent(CommandTabsSaveKey)
        End Sub

        Public Shared Sub Save(message As String)
            _usageRecorder.RecordEvent(CommandTabsSaveKey, message)
        End Sub

        Public Shared Sub Save(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsSaveKey, message, content)
        End Sub

        Public Shared Sub SaveAs()
            _usageRecorder.RecordEvent(CommandTabsSaveAsKey)
        End Sub

        Public Shared Sub SaveAs(message As String)
            _usageRecorder.RecordEvent(CommandTabsSaveAsKey, message)
        End Sub

        Public Shared Sub SaveAs(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsSaveAsKey, message, content)
        End Sub

        ''' <summary>
        ''' The menu class further down has its own Help and About keys, so the same command is told
        ''' apart by where it was invoked.
        ''' </summary>
        Public Shared Sub Help()
            _usageRecorder.RecordEvent(CommandTabsHelpKey)
        End Sub

        Public Shared Sub Help(message As String)
            _usageRecorder.RecordEvent(CommandTabsHelpKey, message)
        End Sub

        Public Shared Sub Help(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsHelpKey, message, content)
        End Sub

        Public Shared Sub About()
            _usageRecorder.RecordEvent(CommandTabsAboutKey)
        End Sub

        Public Shared Sub About(message As String)
            _usageRecorder.RecordEvent(CommandTabsAboutKey, message)
        End Sub

        Public Shared Sub About(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsAboutKey, message, content)
        End Sub

        ''' <summary>
        ''' The brackets let the reserved word New serve as a method name here, separate from the
        ''' constructors.
        ''' </summary>
        Public Shared Sub [New]()
            _usageRecorder.RecordEvent(CommandTabsNewKey)
        End Sub

        Public Shared Sub [New](message As String)
            _usageRecorder.RecordEvent(CommandTabsNewKey, message)
        End Sub

        Public Shared Sub [New](message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsNewKey, message, content)
        End Sub

        ''' <summary>
        ''' Profile-folder, reload and cache-folder commands each get their own key and the same
        ''' three overloads.
        ''' </summary>
        Public Shared Sub OpenProfileFolder()
            _usageRecorder.RecordEvent(CommandTabsOpenProfileFolderKey)
        End Sub

        Public Shared Sub OpenProfileFolder(message As String)
            _usageRecorder.RecordEvent(CommandTabsOpenProfileFolderKey, message)
        End Sub

        Public Shared Sub OpenProfileFolder(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsOpenProfileFolderKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the reload key.
        ''' </summary>
        Public Shared Sub ReloadProfile()
            _usageRecorder.RecordEvent(CommandTabsReloadProfileKey)
        End Sub

        Public Shared Sub ReloadProfile(message As String)
            _usageRecorder.RecordEvent(CommandTabsReloadProfileKey, message)
        End Sub

        Public Shared Sub ReloadProfile(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsReloadProfileKey, message, content)
        End Sub

        ''' <summary>
        ''' Last of the tab events, keyed for opening the cache folder.
        ''' </summary>
        Public Shared Sub OpenCacheFolder()
            _usageRecorder.RecordEvent(CommandTabsOpenCacheFolderKey)
        End Sub

        Public Shared Sub OpenCacheFolder(message As String)
            _usageRecorder.RecordEvent(CommandTabsOpenCacheFolderKey, message)
        End Sub

        Public Shared Sub OpenCacheFolder(message As String, content As String)
            _usageRecorder.RecordEvent(CommandTabsOpenCacheFolderKey, message, content)
        End Sub


    End Class


    ''' <summary>
    ''' Scope for the application menu, with events for help, about, exit and opening a recent
    ''' profile.
    ''' </summary>
    Public Class ApplicationMenu
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const ApplicationMenuKey = "86ab770a-bbbf-4bb8-8c46-bf506f78eef8"

        ' Identifies events of the applications menu in the usage recording database
        Const ApplicationMenuHelpKey = "45ff0098-1f03-4ca8-9b27-d1e9d7d16d25"

        ' Identifies events of the applications menu in the usage recording database
        Const ApplicationMenuAboutKey = "bbda74c8-3abd-4e2f-a4ac-0a91be79c31b"

        ' Identifies events of the applications menu in the usage recording database
        Const ApplicationMenuExitKey = "77080c93-8623-440b-9818-c667f0cdd1db"

        ' Identifies events of the applications menu in the usage recording database
        Const ApplicationMenuOpenRecentProfileKey = "bd2ed2ee-67ec-4dc4-8977-9e89a51f95dd"


        ''' <summary>
        ''' Enters the menu state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(ApplicationMenuKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(ApplicationMenuKey, message)
        End Sub


        ''' <summary>
        ''' Private explicit implementation, so the menu state is left only through Using or an
        ''' IDisposable cast.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub

        ''' <summary>
        ''' Uses ApplicationMenuHelpKey, not CommandTabsHelpKey, so menu help and tab help are
        ''' recorded apart.
        ''' </summary>
        Public Shared Sub Help()
            _usageRecorder.RecordEvent(ApplicationMenuHelpKey)
        End Sub

        Public Shared Sub Help(message As String)
            _usageRecorder.RecordEvent(ApplicationMenuHelpKey, message)
        End Sub

        Public Shared Sub Help(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationMenuHelpKey, message, content)
        End Sub

        Public Shared Sub About()
            _usageRecorder.RecordEvent(ApplicationMenuAboutKey)
        End Sub

        Public Shared Sub About(message As String)
            _usageRecorder.RecordEvent(ApplicationMenuAboutKey, message)
        End Sub

        Public Shared Sub About(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationMenuAboutKey, message, content)
        End Sub

        ''' <summary>
        ''' Brackets escape the reserved word Exit. This only records the event and does not end the
        ''' application or close any session.
        ''' </summary>
        Public Shared Sub [Exit]()
            _usageRecorder.RecordEvent(ApplicationMenuExitKey)
        End Sub

        Public Shared Sub [Exit](message As String)
            _usageRecorder.RecordEvent(ApplicationMenuExitKey, message)
        End Sub

        Public Shared Sub [Exit](message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationMenuExitKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the key for opening a recent profile from the menu.
        ''' </summary>
        Public Shared Sub OpenRecentProfile()
            _usageRecorder.RecordEvent(ApplicationMenuOpenRecentProfileKey)
        End Sub

        Public Shared Sub OpenRecentProfile(message As String)
            _usageRecorder.RecordEvent(ApplicationMenuOpenRecentProfileKey, message)
        End Sub

        Public Shared Sub OpenRecentProfile(message As String, content As String)
            _usageRecorder.RecordEvent(ApplicationMenuOpenRecentProfileKey, message, content)
        End Sub


    End Class


    ''' <summary>
    ''' Scope for the section editor, with events for OK, Cancel and jumping to the referencing
    ''' section.
    ''' </summary>
    Public Class SectionEditor
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const SectionEditorKey = "7c13c3d5-3507-409a-b122-2c129e3fb2de"

        ' Identifies events of the section editor in the usage recording database
        Const SectionEditorOkKey = "88824a85-d2b3-4cd6-908d-e0050a131935"

        ' Identifies events of the section editor in the usage recording database
        Const SectionEditorCancelKey = "2a8d44cf-a679-4dfa-8a9e-eb122de7e59e"

        ' Identifies events of the section editor in the usage recording database
        Const SectionEditorGotoReferencingSectionKey = "e2896111-9069-41cf-be9f-3b8fd4a607b3"


        ''' <summary>
        ''' Enters the editor state with no message; opening a second editor scope makes a second,
        ''' independent EnterState call.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(SectionEditorKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(SectionEditorKey, message)
        End Sub


        ''' <summary>
        ''' Each scope disposes only its own handle, so nested editor scopes have to be disposed one
        ''' by one.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub

        ''' <summary>
        ''' Ok and Cancel use separate keys, so how the editor was closed can be told from the
        ''' recorded events alone.
        ''' </summary>
        Public Shared Sub Ok()
            _usageRecorder.RecordEvent(SectionEditorOkKey)
        End Sub

        Public Shared Sub Ok(message As String)
            _usageRecorder.RecordEvent(SectionEditorOkKey, message)
        End Sub

        Public Shared Sub Ok(message As String, content As String)
            _usageRecorder.RecordEvent(SectionEditorOkKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the cancel key.
        ''' </summary>
        Public Shared Sub Cancel()
            _usageRecorder.RecordEvent(SectionEditorCancelKey)
        End Sub

        Public Shared Sub Cancel(message As String)
            _usageRecorder.RecordEvent(SectionEditorCancelKey, message)
        End Sub

        Public Shared Sub Cancel(message As String, content As String)
            _usageRecorder.RecordEvent(SectionEditorCancelKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the key for moving to the referencing section.
        ''' </summary>
        Public Shared Sub GotoReferencingSection()
            _usageRecorder.RecordEvent(SectionEditorGotoReferencingSectionKey)
        End Sub

        Public Shared Sub GotoReferencingSection(message As String)
            _usageRecorder.RecordEvent(SectionEditorGotoReferencingSectionKey, message)
        End Sub

        Public Shared Sub GotoReferencingSection(message As String, content As String)
            _usageRecorder.RecordEvent(SectionEditorGotoReferencingSectionKey, message, content)
        End Sub


    End Class


    ''' <summary>
    ''' Scope for the selected-section presenter, with events for selection, create new, edit, go to
    ''' and create new into.
    ''' </summary>
    Public Class SelectedSectionPresenter
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const SelectedSectionPresenterKey = "da9f3c59-47ec-4d79-a06d-bc4e3cd449b8"

        ' Identifies events of the selected section in the usage recording database
        Const SelectedSectionPresenterSectionSelectedKey = "98b77e75-bd66-4d94-85b9-cf02678a227e"

        ' Identifies events of the selected section in the usage recording database
        Const SelectedSectionPresenterCreateNewKey = "6bf0ed19-5127-4f09-a777-8735f36e067d"

        ' Identifies events of the selected section in the usage recording database
        Const SelectedSectionPresenterEditKey = "eba14e88-d59a-4e39-a169-b08295cdbe40"

        ' Identifies events of the selected section in the usage recording database
        Const SelectedSectionPresenterGotoKey = "6e44c77d-1c45-4a09-ba71-93b19d897038"

        ' Identifies events of the selected section in the usage recording database
        Const SelectedSectionPresenterCreateNewIntoKey = "da513b02-4d4f-4b79-ab79-d3b5cd58cd06"


        ''' <summary>
        ''' Enters the selected-section state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(SelectedSectionPresenterKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(SelectedSectionPresenterKey, message)
        End Sub


        ''' <summary>
        ''' Private explicit implementation; dispose through Using or an IDisposable cast.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub

        ''' <summary>
        ''' SectionSelected("node") forwards as
        ''' RecordEvent(SelectedSectionPresenterSectionSelectedKey, "node").
        ''' </summary>
        Public Shared Sub SectionSelected()
            _usageRecorder.RecordEvent(SelectedSectionPresenterSectionSelectedKey)
        End Sub

        Public Shared Sub SectionSelected(message As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterSectionSelectedKey, message)
        End Sub

        Public Shared Sub SectionSelected(message As String, content As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterSectionSelectedKey, message, content)
        End Sub

        ''' <summary>
        ''' CreateNew and CreateNewInto below use separate keys, so the two creation paths are
        ''' recorded as different events.
        ''' </summary>
        Public Shared Sub CreateNew()
            _usageRecorder.RecordEvent(SelectedSectionPresenterCreateNewKey)
        End Sub

        Public Shared Sub CreateNew(message As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterCreateNewKey, message)
        End Sub

        Public Shared Sub CreateNew(message As String, content As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterCreateNewKey, message, content)
        End Sub

        Public Shared Sub Edit()
            _usageRecorder.RecordEvent(SelectedSectionPresenterEditKey)
        End Sub

        Public Shared Sub Edit(message As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterEditKey, message)
        End Sub

        Public Shared Sub Edit(message As String, content As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterEditKey, message, content)
        End Sub

        ''' <summary>
        ''' Brackets escape the reserved word Goto so it can be a method name.
        ''' </summary>
        Public Shared Sub [Goto]()
            _usageRecorder.RecordEvent(SelectedSectionPresenterGotoKey)
        End Sub

        Public Shared Sub [Goto](message As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterGotoKey, message)
        End Sub

        Public Shared Sub [Goto](message As String, content As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterGotoKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the key for creating a new section into the selected
        ''' one.
        ''' </summary>
        Public Shared Sub CreateNewInto()
            _usageRecorder.RecordEvent(SelectedSectionPresenterCreateNewIntoKey)
        End Sub

        Public Shared Sub CreateNewInto(message As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterCreateNewIntoKey, message)
        End Sub

        Public Shared Sub CreateNewInto(message As String, content As String)
            _usageRecorder.RecordEvent(SelectedSectionPresenterCreateNewIntoKey, message, content)
        End Sub


    End Class


    ''' <summary>
    ''' Scope for the profile sections view, with events for activate, create, expand, collapse,
    ''' delete, go to feature and go to section.
    ''' </summary>
    Public Class ProfileSections
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const ProfileSectionsKey = "9171e752-49b9-4ad9-ab74-4cc664e11ee4"

        ' Identifies events of the profile sections in the usage recording database
        Const ProfileSectionsSectionActivatedKey = "9c199225-0734-4658-913d-549e38ff9450"

        ' Identifies events of the profile sections in the usage recording database
        Const ProfileSectionsSectionCreatedKey = "3548a6d5-6d03-44c2-abbe-e0a83164054a"

        ' Identifies events of the profile sections in the usage recording database
        Const ProfileSectionsSectionExpandedKey = "e66ac934-83c3-45b2-b700-034600d304a8"

        ' Identifies events of the profile sections in the usage recording database
        Const ProfileSectionsSectionCollapsedKey = "9162cc96-11e8-4c22-a703-a44d7aaa3f55"

        ' Identifies events of the profile sections in the usage recording database
        Const ProfileSectionsSectionDeletedKey = "beabc37f-4992-429c-af12-908c80a823da"

        ' Identifies events of the profile sections in the usage recording database
        Const ProfileSectionsGotoFeatureKey = "2f9a8c02-3397-4d6f-a72c-0cc09809dcb3"

        ' Identifies events of the profile sections in the usage recording database
        Const ProfileSectionsGotoSectionKey = "4803c2c2-b7ad-44ca-8f0e-96ab168bc140"


        ''' <summary>
        ''' Enters the profile-sections state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(ProfileSectionsKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(ProfileSectionsKey, message)
        End Sub


        ''' <summary>
        ''' Private explicit implementation; dispose through Using or an IDisposable cast.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the key for activating a section.
        ''' </summary>
        Public Shared Sub SectionActivated()
            _usageRecorder.RecordEvent(ProfileSectionsSectionActivatedKey)
        End Sub

        Public Shared Sub SectionActivated(message As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionActivatedKey, message)
        End Sub

        Public Shared Sub SectionActivated(message As String, content As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionActivatedKey, message, content)
        End Sub

        ''' <summary>
        ''' Records creation under a key distinct from the selected-section presenter's CreateNew,
        ''' so the two views stay apart.
        ''' </summary>
        Public Shared Sub SectionCreated()
            _usageRecorder.RecordEvent(ProfileSectionsSectionCreatedKey)
        End Sub

        Public Shared Sub SectionCreated(message As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionCreatedKey, message)
        End Sub

        Public Shared Sub SectionCreated(message As String, content As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionCreatedKey, message, content)
        End Sub

        ''' <summary>
        ''' Expanded and Collapsed have separate keys, so each toggle of a section is recorded as
        ''' its own event.
        ''' </summary>
        Public Shared Sub SectionExpanded()
            _usageRecorder.RecordEvent(ProfileSectionsSectionExpandedKey)
        End Sub

        Public Shared Sub SectionExpanded(message As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionExpandedKey, message)
        End Sub

        Public Shared Sub SectionExpanded(message As String, content As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionExpandedKey, message, content)
        End Sub

        Public Shared Sub SectionCollapsed()
            _usageRecorder.RecordEvent(ProfileSectionsSectionCollapsedKey)
        End Sub

        Public Shared Sub SectionCollapsed(message As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionCollapsedKey, message)
        End Sub

        Public Shared Sub SectionCollapsed(message As String, content As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionCollapsedKey, message, content)
        End Sub

        ''' <summary>
        ''' Same three-overload pattern, under the key for deleting a section.
        ''' </summary>
        Public Shared Sub SectionDeleted()
            _usageRecorder.RecordEvent(ProfileSectionsSectionDeletedKey)
        End Sub

        Public Shared Sub SectionDeleted(message As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionDeletedKey, message)
        End Sub

        Public Shared Sub SectionDeleted(message As String, content As String)
            _usageRecorder.RecordEvent(ProfileSectionsSectionDeletedKey, message, content)
        End Sub

        ''' <summary>
        ''' GotoFeature and GotoSection use separate keys for the two navigation targets.
        ''' </summary>
        Public Shared Sub GotoFeature()
            _usageRecorder.RecordEvent(ProfileSectionsGotoFeatureKey)
        End Sub

        Public Shared Sub GotoFeature(message As String)
            _usageRecorder.RecordEvent(ProfileSectionsGotoFeatureKey, message)
        End Sub

        Public Shared Sub GotoFeature(message As String, content As String)
            _usageRecorder.RecordEvent(ProfileSectionsGotoFeatureKey, message, content)
        End Sub

        ''' <summary>
        ''' Last event of this view, keyed for moving to a section.
        ''' </summary>
        Public Shared Sub GotoSection()
            _usageRecorder.RecordEvent(ProfileSectionsGotoSectionKey)
        End Sub

        Public Shared Sub GotoSection(message As String)
            _usageRecorder.RecordEvent(ProfileSectionsGotoSectionKey, message)
        End Sub

        Public Shared Sub GotoSection(message As String, content As String)
            _usageRecorder.RecordEvent(ProfileSectionsGotoSectionKey, message, content)
        End Sub


    End Class


    ''' <summary>
    ''' State-only scope for the light theme, with no event methods. The three theme classes differ
    ''' only in their key.
    ''' </summary>
    Public Class LightTheme
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const LightThemeKey = "a37b1623-301b-4754-863e-d0272201146c"


        ''' <summary>
        ''' Enters the light theme state with no message; the overload below adds one.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(LightThemeKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(LightThemeKey, message)
        End Sub


        ''' <summary>
        ''' Private explicit implementation; the light theme state is left only through Using or an
        ''' IDisposable cast.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class


    ''' <summary>
    ''' State-only scope for the dark theme. Nothing here closes another theme scope, so a caller
    ''' that switches themes disposes the old scope itself.
    ''' </summary>
    Public Class DarkTheme
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const DarkThemeKey = "56f6dd41-f8f9-4aed-9115-b7e5eb1a7d5c"


        ''' <summary>
        ''' Enters the dark theme state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(DarkThemeKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(DarkThemeKey, message)
        End Sub


        ''' <summary>
        ''' Private explicit implementation; dispose through Using or an IDisposable cast.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class


    ''' <summary>
    ''' State-only scope for the legacy theme, built the same way as the other two theme classes.
    ''' </summary>
    Public Class LegacyTheme
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const LegacyThemeKey = "0a86ac49-25a3-4a5f-99f6-ad7a7aa5592c"


        ''' <summary>
        ''' Enters the legacy theme state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(LegacyThemeKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(LegacyThemeKey, message)
        End Sub


        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class


    ''' <summary>
    ''' State-only scope for the modes tab. It and the variables, advanced and features tabs share
    ''' the same shape, each with its own key.
    ''' </summary>
    Public Class ModesTab
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const ModesTabKey = "ca7bb88d-f50b-4044-b5e9-d36f022c4631"


        ''' <summary>
        ''' Enters the modes tab state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(ModesTabKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(ModesTabKey, message)
        End Sub


        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class


    ''' <summary>
    ''' State-only scope for the variables tab.
    ''' </summary>
    Public Class VariablesTab
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const VariablesTabKey = "5c2e623a-2af0-4e3e-8fae-afaadfebe771"


        ''' <summary>
        ''' Enters the variables tab state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(VariablesTabKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(VariablesTabKey, message)
        End Sub


        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class


    ''' <summary>
    ''' State-only scope for the advanced tab.
    ''' </summary>
    Public Class AdvancedTab
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const AdvancedTabKey = "c67c9475-66bd-403a-9266-fee58568b1d8"


        ''' <summary>
        ''' Enters the advanced tab state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(AdvancedTabKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(AdvancedTabKey, message)
        End Sub


        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class


    ''' <summary>
    ''' State-only scope for the features tab, the last of the tab scopes.
    ''' </summary>
    Public Class FeaturesTab
        Implements IDisposable

        Private _state As IDisposable

        ' Identifies this state of the application in the usage recording database
        Const FeaturesTabKey = "ab62ea8b-1889-4b94-af03-092eb90a60f4"


        ''' <summary>
        ''' Enters the features tab state with a message of Nothing.
        ''' </summary>
        Public Sub New()
            _state = _usageRecorder.EnterState(FeaturesTabKey, Nothing)
        End Sub

        Public Sub New(message As String)
            _state = _usageRecorder.EnterState(FeaturesTabKey, message)
        End Sub


        ''' <summary>
        ''' Private explicit implementation, like every scope here: a features tab scope is left
        ''' only through Using or an IDisposable cast.
        ''' </summary>
        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub


    End Class


End Class
End Namespace
