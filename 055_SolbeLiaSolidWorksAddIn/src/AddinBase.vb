Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Application
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolbeLia.Library
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.Linq
Imports Microsoft.Win32
Imports SolidWorksTools
Imports System.Reflection
Imports System.Windows
Imports System.Drawing
Imports SolbeLia.Library.Bootstrap
Imports IContextMenuHost = SolbeLia.Interfaces.Application.IContextMenuHost

<ComVisible(True)>
<CLSCompliant(False)>
Partial Public MustInherit Class AddinBase : Implements IApplicationHost, IAddIn, SwAddin, SwPEManager
    Private _application As IApplication
    Private _solidWorks As SldWorks
    Private _addinId As Integer
    Private _commandManager As CommandManager
    Private _toolbarIconGenerator As ToolbarIconGenerator
    Private _bitmapHandler As BitmapHandler

#Region "Sub Classes"
    ''' <summary>
    ''' Subscribes to the host's OnIdleNotify for as long as the instance lives. Disposing sets
    ''' the WithEvents field to Nothing, which detaches the handler and stops the callbacks.
    ''' </summary>
    Private Class IdleCallbackHandler : Implements IDisposable
        Public Sub New(sw As SldWorks, callback As Action)
            _sw = sw
            _callback = callback
        End Sub

        Private WithEvents _sw As SldWorks
        Private _callback As Action

        ''' <summary>
        ''' Runs the callback on every idle notification and always returns 0. An exception
        ''' thrown by the callback leaves this handler unhandled.
        ''' </summary>
        Private Function _sw_OnIdleNotify() As Integer Handles _sw.OnIdleNotify
            _callback()
            Return 0
        End Function

        Private disposedValue As Boolean
        Protected Overridable Sub Dispose(disposing As Boolean)
            If disposedValue Then Return
            If disposing Then
                ' Assigning Nothing to _sw unhooks OnIdleNotify, so the callback is never
                ' called after Dispose.
                _callback = Nothing
                _sw = Nothing
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
#End Region

#Region "Custom Interface"
    ''' <summary>
    ''' This handle IApplication instance for this add-in.
    ''' </summary>
    <CLSCompliant(False)>
    Protected MustOverride Function CreateApplication() As IApplication
    Protected MustOverride Function GetSolidWorksMinimumSupportedVersion() As Version
    Protected MustOverride Function GetSolidWorksMaximumSupportedVersion() As Version
    Protected MustOverride Sub HandleException(ex As Exception)
    Protected MustOverride Function GetCommandManagerBaseId() As Integer
    Protected MustOverride Function GetPartnerEntitlement() As String

    <CLSCompliant(False)>
    Public ReadOnly Property Application As IApplication
        Get
            Return _application
        End Get
    End Property

    <CLSCompliant(False)>
    Public ReadOnly Property SolidWorks As SldWorks
        Get
            Return _solidWorks
        End Get
    End Property

    Public ReadOnly Property AddinId As Integer
        Get
            Return _addinId
        End Get
    End Property

    <CLSCompliant(False)>
    Public ReadOnly Property CommandManager As CommandManager
        Get
            Return _commandManager
        End Get
    End Property

    Public ReadOnly Property ToolbarIconGenerator As ToolbarIconGenerator
        Get
            Return _toolbarIconGenerator
        End Get
    End Property

    Public ReadOnly Property BitmapHandler As BitmapHandler
        Get
            Return _bitmapHandler
        End Get
    End Property

    ''' <summary>
    ''' Invokes a registered command defined using a <see cref="CommandItem"/> instance.
    ''' </summary>
    ''' <param name="commandName">Name of the command registered in <see cref="CommandManager"/> to invoke.</param>
    Protected Sub InvokeCommand(commandName As String)
        ' The main user interface, when present, is activated before the command runs.
        Application.MainUserInterface?.Activate()
        CommandManager.InvokeCommand(commandName)
    End Sub

    ''' <summary>
    ''' Returns an icon for a registered command defined using a <see cref="CommandItem"/> instance.
    ''' </summary>
    ''' <param name="command">The icon requested.</param>
    ''' <param name="size">The size of the icon, 16, 20, 24 or 32 pixels.</param>
    ''' <returns>An instance of <see cref="IconDefinition"/> that defines the icon or null if not icons is defined.</returns>
    <CLSCompliant(False)>
    Public Overridable Function GetCommandIcon(command As ICommandPresenter, size As Integer) As IconDefinition
        ' Returns Nothing by default, and overriding classes supply the icons.
        Return Nothing
    End Function

    Private Sub VerifySolidWorksVersion()
        ' The revision string is split on dots and only the first two parts are used, so
        ' "31.2.0" gives 31.2. With fewer than two parts the version stays 0.0, and a part
        ' that is not a number makes Integer.Parse throw.
        Dim s() As String = _solidWorks.RevisionNumber.Split("."c)
        Dim major As Integer = 0
        Dim minor As Integer = 0
        If s.Count >= 2 Then
            major = Integer.Parse(s(0))
            minor = Integer.Parse(s(1))
        End If
        ' Version throws ArgumentOutOfRangeException for negative components, so a negative
        ' part is clamped to 0.
        If major < 0 Then major = 0
        If minor < 0 Then minor = 0

        ' Verify minimum required version for IApplication interface.
        Dim currentVersion As New Version(major, minor)
        ' Nothing means there is no lower bound, and a revision equal to the minimum passes.
        Dim minRequirement As Version = GetSolidWorksMinimumSupportedVersion()
        If minRequirement IsNot Nothing AndAlso currentVersion < minRequirement Then
            Throw New IncompatibilityException(
                $"{My.Application.Info.ProductName} is not compatible with SolidWorks revision {currentVersion} or older.",
                currentVersion,
                My.Application.Info.Version,
                minRequirement)
        End If

        ' Verify maximum supported version for IApplication/Plugin interface.
        Dim maxRequirement As Version = GetSolidWorksMaximumSupportedVersion()
        If maxRequirement IsNot Nothing AndAlso currentVersion > maxRequirement Then
            Throw New IncompatibilityException(
                $"{My.Application.Info.ProductName} is not compatible with SolidWorks revision {currentVersion} or newer.",
                currentVersion,
                My.Application.Info.Version,
                maxRequirement)
        End If
    End Sub

    Protected Overridable Sub InitializeCommandManager()
        ' The context menu uses this base id plus 2000 for its own ids.
        _commandManager = New CommandManager(Me, GetCommandManagerBaseId())
    End Sub

    Protected Overridable Sub TerminateCommandManager()
        ' Returns when the manager was never created or is already terminated, so calling this
        ' twice does nothing.
        If _commandManager Is Nothing Then Return
        Try
            ' An InvalidComObjectException from Dispose is ignored so that the field is still
            ' cleared below.
            _commandManager.Dispose()
        Catch e As InvalidComObjectException
            ' Ignore
        End Try

        _commandManager = Nothing
    End Sub

    ''' <summary>
    ''' Events that are triggered when the host is about to close.
    ''' </summary>
    Public Event Closing As EventHandler Implements IApplicationHost.Closing

    ''' <summary>
    ''' Triggers the <see cref="Closing"/> event.
    ''' </summary>
    Protected Sub OnClosing(e As EventArgs)
        RaiseEvent Closing(Me, e)
    End Sub

    ''' <summary>
    ''' Called when the application is terminating.
    ''' </summary>
    <CLSCompliant(False)>
    Public Overridable Sub OnApplicationTerminating(app As IApplication)
        ' This is where you can clean up commands created by the command manager or any other add-in artifacts created by
        ' this add-in.
    End Sub

    ''' <summary>
    ''' This is where the add-in will have removed itself from solidworks.
    ''' </summary>
    Public Overridable Sub OnApplicationTerminated()

    End Sub
#End Region

#Region "Registration Helper Functions (required)"
    <ComRegisterFunction>
    Public Shared Sub RegisterFunction(t As Type)
        ' The type must carry SwAddinAttribute, because its Description, Title and
        ' LoadAtStartup are read below without a check.
        Dim swAttr As SwAddinAttribute = Nothing
        Dim objAttrisbutes() As Object = System.Attribute.GetCustomAttributes(t, GetType(SwAddinAttribute))
        If (objAttrisbutes.Length > 0) Then
            swAttr = CType(objAttrisbutes(0), SwAddinAttribute)
        End If

        ' The add-in entry is written under HKLM, which needs administrator rights. The
        ' startup flag is written under HKCU and only affects the registering user.
        Dim rk As RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim nk As RegistryKey = Microsoft.Win32.Registry.CurrentUser

        Dim skey As String = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString() + "}"
        Dim key As RegistryKey = rk.CreateSubKey(skey)

        key.SetValue(Nothing, 0)
        key.SetValue("Description", swAttr.Description)
        key.SetValue("Title", swAttr.Title)
        key.Close()

        skey = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString() + "}"
        key = nk.CreateSubKey(skey)
        ' The LoadAtStartup Boolean is stored as a DWORD, 1 or 0.
        key.SetValue(Nothing, swAttr.LoadAtStartup, RegistryValueKind.DWord)
        key.Close()
    End Sub

    <ComUnregisterFunction>
    Public Shared Sub UnregisterFunction(t As Type)
        Dim rk As RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim nk As RegistryKey = Microsoft.Win32.Registry.CurrentUser

        Dim skey As String = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString() + "}"
        ' Passing False means a missing key does not throw, so unregistering an add-in that is
        ' not registered succeeds.
        rk.DeleteSubKey(skey, False)
        skey = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString() + "}"
        nk.DeleteSubKey(skey, False)
    End Sub

#Region "IAddIn implementation"
    ''' <summary>
    ''' Handle to the SolidWorks main window.
    ''' </summary>
    Public ReadOnly Property HWnd As Integer Implements IApplicationHost.HWnd
        Get
            If _solidWorks Is Nothing Then Throw New InvalidOperationException("Add-in is not initialized properly.")
            Dim hWndx As Integer
            Dim fr As Frame = CType(_solidWorks.Frame, Frame)
            ' An IntPtr size of 8 means a 64-bit process, where the 64-bit handle is narrowed
            ' to Integer by CType.
            If (IntPtr.Size = 8) Then
                hWndx = CType(fr.GetHWndx64, Integer)
            Else
                hWndx = fr.GetHWnd()
            End If
            Return hWndx
        End Get
    End Property

    ''' <summary>
    ''' This will close the add-in by calling ISldWorks.UnloadAddIn.
    ''' </summary>
    Public Sub Close() Implements IApplicationHost.Close
        If _solidWorks IsNot Nothing Then
            ' Unloads by the assembly path of the derived runtime type, not of this base
            ' class.
            _solidWorks.UnloadAddIn(Me.GetType().Assembly.Location)
        End If
    End Sub

    ''' <summary>
    ''' Indicates the type of application this implementation is hosting.
    ''' </summary>
    Public ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
        Get
            Return ApplicationHostType.Plugin
        End Get
    End Property
#End Region

#Region "IServiceProvider Implementation"

    Private _userInterfaceFactory As UserInterfaceFactory

    Public Overridable Sub InitializeServices() Implements IApplicationHost.InitializeServices
        _userInterfaceFactory = New UserInterfaceFactory(Me, _solidWorks)
    End Sub

    Public Overridable Sub TerminateServices() Implements IApplicationHost.TerminateServices
        ' Must run after InitializeServices, because the factory is used without a null check.
        _userInterfaceFactory.Dispose()
        _userInterfaceFactory = Nothing
    End Sub

    Public Overridable Function GetService(Of T As Class)() As T Implements IServiceProvider.GetService
        ' The add-in itself is tried first, so it wins over the factory when both implement T.
        ' The factory is skipped while it is Nothing.
        For Each s As Object In New Object() {Me, _userInterfaceFactory}
            If s IsNot Nothing AndAlso GetType(T).IsAssignableFrom(s.GetType) Then Return CType(s, T)
        Next
        Return Nothing
    End Function

#End Region

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
    End Sub

    <CLSCompliant(False)>
    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
    End Sub

#Region "Context Menu"
    Private _contextMenu As AddInContextMenu

    ''' <summary>
    ''' These names are resolved relative to the namespace of the derived add-in type, so the
    ''' embedded resources must sit there.
    ''' </summary>
    Private _smallMainIcon As String = "MainIconSmall.bmp"
    Private _largeMainIcon As String = "MainIconLarge.bmp"
    Private _smallIconList As String = "small_command_icons.bmp"
    Private _largeIconList As String = "large_command_icons.bmp"

    <CLSCompliant(False)>
    Public Sub CreateContextMenu(menuItems As IEnumerable(Of ICustomCommand)) Implements IContextMenuHost.CreateContextMenu
        ' If parent menu and toolbar has not been created yet, create it here.
        If _contextMenu Is Nothing Then
            ' Parent Toolbar and Menu
            Dim menuBitmapHandler As New BitmapHandler(Me)

            ' Create a list bitmap for the context menu.
            Dim ctxMenuList As New List(Of String)
            ' A missing resource yields an empty string, which is then passed on as the icon
            ' path.
            ctxMenuList.Add(menuBitmapHandler.CreateTemporaryFileFromResourceBitmap(_smallMainIcon))
            ctxMenuList.Add(menuBitmapHandler.CreateTemporaryFileFromResourceBitmap(_largeMainIcon))

            ' The small and large icon files are each passed twice, filling both icon pairs.
            _contextMenu = New AddInContextMenu(
                ctxMenuList(0),
                ctxMenuList(1),
                ctxMenuList(0),
                ctxMenuList(1),
                Me,
                GetCommandManagerBaseId() + 2000)
            _contextMenu.Initialize()
        End If

        ' Create a list containing all items to remove.  Items defined by the
        ' new command list will be removed from this and this list will be 
        ' used to remove left over items.
        Dim toRemove As List(Of String) = (From item In _contextMenu.MenuItems Select item.Key).ToList
        ' Items are numbered by their position in menuItems. Three commands get MenuId+1, +2
        ' and +3, so reordering the list renumbers them.
        Dim menuItemCounter As Integer = 1

        For Each customCommand As ICustomCommand In menuItems
            ' Add menu
            _contextMenu.AddMenuItem(customCommand, _contextMenu.MenuId + menuItemCounter)

            ' Remove item from tool/menu bar to remove list.
            toRemove.Remove(customCommand.Id)

            ' Increment to next id.
            menuItemCounter += 1
        Next

        ' Remove items left in toRemove list.
        For Each id As String In toRemove
            ' Only ids that are absent from the new command list reach here.
            _contextMenu.MenuItems.Remove(id)
        Next

        ' Always display the whole menu.
        _contextMenu.Activate()
    End Sub

    Public Sub DestroyContextMenu() Implements IContextMenuHost.DestroyContextMenu
        ' Calling this again after termination does nothing.
        If _contextMenu IsNot Nothing Then
            _contextMenu.Terminate()
            _contextMenu = Nothing
        End If
    End Sub

    Public Sub OnContextMenuItemClicked(id As String) Implements IContextMenuHost.OnContextMenuItemClicked
        ' CurrentDispatcher belongs to the calling thread, so Invoke runs the command
        ' synchronously on that thread. The menu must exist and must hold the id.
        System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(
            Sub()
                _contextMenu.MenuItems(id).Execute(Nothing)
            End Sub)
    End Sub

    Public Function IsContextMenuItemEnabled(id As String) As Integer Implements IContextMenuHost.IsContextMenuItemEnabled
        ' Not interested if the menu item has not been loaded.
        If Not _contextMenu.MenuItems.ContainsKey(id) Then Return 0

        ' Check CanExecute on this item.
        Dim canExecute As Boolean = False

        System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(
            Sub()
                canExecute = _contextMenu.MenuItems(id).CanExecute(Nothing)
            End Sub)

        If canExecute Then Return 1 Else Return 0
    End Function
#End Region

    Protected Overridable Function SolidWorks_DestroyNotify() As Integer
        Return 0
    End Function

    <CLSCompliant(False)>
    Public Overridable Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        ' Always activate the requested mode.
        Return True
    End Function

    ''' <summary>
    ''' The caller owns the returned handle and must dispose it to stop the callback. Each call
    ''' adds another independent subscription.
    ''' </summary>
    Public Function SetIdleCallback(callback As Action) As System.IDisposable Implements IApplicationHost.SetIdleCallback
        If _solidWorks Is Nothing Then Throw New InvalidOperationException("Failed to set idle callback - SolidWorks instance is not available.")
        Return New IdleCallbackHandler(_solidWorks, callback)
    End Function
#End Region
End Class
