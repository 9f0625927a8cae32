' Registers an add-in's menus and toolbars with SolidWorks and routes SolidWorks callbacks back to
' menu item presenters. On construction it gets the native command manager and builds command
' groups from the application menu and the command tabs, handing out group ids counted up from the
' base id. Each registered command gets unique invoke and enable method names mapped to its
' presenter, and InvokeCommand and GetCommandState resolve those names when SolidWorks calls back.
' Global menu items are added once per document type, and they are removed again, together with
' all groups, when the object is disposed.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Input
Imports swconst = SolidWorks.Interop.swconst
<CLSCompliant(False)>
Public Class CommandManager
  Implements IDisposable


  ''' <summary>
  '''  An integer used to identify this CommandManager in the SWTools command space.
  ''' </summary>
  Private _nextId As Integer

  Private _baseId As Integer

  Private _parent As AddinBase

  Private _commandManager As Global.SolidWorks.Interop.sldworks.CommandManager

  Private _commandGroups As New List(Of CommandGroup)

  ''' <summary>
  ''' Maps each generated invoke name to its presenter. InvokeCommand looks names up here and throws
  ''' for any name that is missing.
  ''' </summary>
  Private _callbackMethods As New Dictionary(Of String, IMenuItemPresenter)
  ''' <summary>
  ''' Maps each generated enable name to its presenter for GetCommandState; it is numbered
  ''' independently of the invoke names.
  ''' </summary>
  Private _enableMethods As New Dictionary(Of String, IMenuItemPresenter)
  ''' <summary>
  ''' Each bitmap resource name requested by AddGlobalMenu, in call order and with duplicates kept,
  ''' for CopyRequiredImageFileNamesToClipboard.
  ''' </summary>
  Private _requiredImageFileNames As New List(Of String)


  ''' <summary>
  ''' Maps the menu name to the invoke callback name for each global item that was created, so
  ''' RemoveGlobalMenus can pass the same pair to RemoveMenu.
  ''' </summary>
  Private _globalMenus As New Dictionary(Of String, String)


  Friend Sub New(ByVal parent As AddinBase, ByVal baseId As Integer)
    _parent = parent
    _baseId = baseId
    ' Ids are handed out upward from the base id, one per group created, so the first group gets
    ' baseId itself.
    _nextId = baseId
    Initialize()
  End Sub

  Public ReadOnly Property BaseId As Integer
    Get
      Return _baseId
    End Get
  End Property

  Public ReadOnly Property Parent As AddinBase
    Get
      Return _parent
    End Get
  End Property

  <CLSCompliant(False)>
  Friend ReadOnly Property NativeCommandManager As Global.SolidWorks.Interop.sldworks.CommandManager
    Get
      Return _commandManager
    End Get
  End Property


  Private Sub Initialize()
    Trace.TraceInformation("Initializing command manager", Me.GetType.Name)

    ' This must run before any group is created, because CreateCommandGroup uses _commandManager.
    _commandManager = _parent.SolidWorks.GetCommandManager(_parent.AddinId)

    ' Without a presenter no groups are created, and the add-in has only what AddGlobalMenu adds
    ' later.
    If _parent.Application.Presenter Is Nothing Then
      Return
    End If

    If _parent.Application.Presenter.ApplicationMenu Is Nothing = False Then
      ' The application menu itself becomes a group with both a menu and a toolbar, holding its
      ' leaf children as commands. Each direct child that has children then gets a group of its
      ' own, since CommandGroup skips items that have children.
      _commandGroups.Add(CreateCommandGroup(_parent.Application.Presenter.ApplicationMenu, True, True))

      Dim list As List(Of IMenuItemPresenter) = Flatten(_parent.Application.Presenter.ApplicationMenu)

      For Each item As IMenuItemPresenter In list
        If item.Children.Count > 0 Then
          _commandGroups.Add(CreateCommandGroup(item, True, True))
        End If
      Next

    End If

    If _parent.Application.Presenter.CommandTabs Is Nothing = False Then
      Dim list As List(Of IMenuItemPresenter) = Flatten(_parent.Application.Presenter.CommandTabs)

      For Each child As IMenuItemPresenter In list
        ' Each direct child of the command tabs gets a group with a toolbar but no menu.
        _commandGroups.Add(CreateCommandGroup(child, False, True))
      Next
    End If

  End Sub

  Private Sub Terminate()
    ' Global menus are removed first, then each group is removed by the id it was created with.
    ' The loop runs over a copy of the list.
    RemoveGlobalMenus()
    For Each commandGroup As CommandGroup In _commandGroups.ToArray
      _commandManager.RemoveCommandGroup2(commandGroup.Id, True)
    Next

    _commandManager = Nothing
  End Sub

  Private Function GetCommandIcon(menuItem As IMenuItemPresenter, size As Integer) As IconDefinition
    Return _parent.GetCommandIcon(menuItem, size)
  End Function

  Public Function CreateCommandGroup(menuItem As IMenuItemPresenter, hasMenu As Boolean, hasToolbar As Boolean) As CommandGroup
    Trace.TraceInformation(String.Format("Creating command group for menu item ""{0}""", menuItem.Header), Me.GetType.Name)

    'Group must be unique for each command manager.
    Dim errors As Integer

    Dim groupId As Integer


    ' A missing Position becomes -1, and that value is used for all three MenuPosition slots
    ' below.
    Dim pos As Integer = If(menuItem.Position, -1)

    ' The current _nextId is tried as the group id. errors receives the native error code, which
    ' is passed on in the exception if creation fails.
    Dim nativeGroup = _commandManager.CreateCommandGroup2(_nextId, menuItem.Header, menuItem.ToolTip, menuItem.ToolTip, 3, True, errors)

    If nativeGroup Is Nothing Then
      Throw New CommandManagerInitializationException(String.Format("Failed to create Command Group for menu iten {0}", menuItem.Header), errors)
    End If

    nativeGroup.MenuPosition(2) = pos
    nativeGroup.MenuPosition(4) = pos
    nativeGroup.MenuPosition(8) = pos

    ' The id is used up only after creation succeeded, so a failed attempt does not skip an id.
    groupId = _nextId
    _nextId += 1

    Dim localizationPath As String = menuItem.LocalizationPath

    Dim iconList As New List(Of String)
    Dim mainIconList As New List(Of String)
    Dim generator As ToolbarIconGenerator = Parent.ToolbarIconGenerator

    ' For each size, the child icons that exist are composed into one strip image. A main icon
    ' resource name is also built as "<LocalizationPath>.MainIcon.<size>x<size>.png", for example
    ' "App.Tools.MainIcon.20x20.png" for size 20. A child without an icon at a given size is left
    ' out of that size's strip.
    For Each iconSize As Integer In {20, 32, 40, 64, 96, 128}
      Dim iconSet As New IconSet()
      For Each child As IMenuItemPresenter In menuItem.Children
        Dim iconDefinition = Parent.GetCommandIcon(child, iconSize)
        If iconDefinition Is Nothing = False Then
          iconSet.Icons.Add(iconDefinition)
        End If
      Next

      'navigate through each item in the menu and
      'attempt to compose an icon from sub-icons.
      If Not iconSet Is Nothing Then
        Dim toolbarImageFileName = generator.CreateToolbarImage(iconSet)

        'Temporary hack because image seems to be missing from the strip when
        'the number of icons is different for each size.
        System.Threading.Thread.Sleep(500)

        iconList.Add(toolbarImageFileName)

        mainIconList.Add(String.Format("{0}.MainIcon.{1}x{1}.png", localizationPath, iconSize))
      End If
    Next

    Dim mainTemporaryFileNames As New List(Of String)

    For Each iconResourceName As String In mainIconList
      ' Each main icon resource is written to a temporary file, because the native group takes
      ' file names rather than resources.
      mainTemporaryFileNames.Add(_parent.BitmapHandler.CreateTemporaryFileFromResourceBitmap(iconResourceName))
    Next

    nativeGroup.MainIconList = mainTemporaryFileNames.ToArray()


    nativeGroup.IconList = iconList.ToArray
    nativeGroup.ShowInDocumentType = 15

    nativeGroup.HasToolbar = hasToolbar
    nativeGroup.HasMenu = hasMenu

    ' The CommandGroup constructor registers and adds every child command, so the group is
    ' complete before Activate is called.
    Dim group As New CommandGroup(Me, groupId, nativeGroup, menuItem.Children)
    nativeGroup.Activate()

    Return group
  End Function

  ''' <summary>
  ''' Each child becomes a menu item named "Header@MenuHeader", for example "Export@File". Its
  ''' callbacks are registered even if adding it fails. Once result turns False, it stays False,
  ''' but each item that was added is still recorded for removal. Two children with the same
  ''' header throw on the dictionary Add.
  ''' </summary>
  Public Function AddGlobalMenu(menu As IMenuItemPresenter) As Boolean
    Trace.TraceInformation(String.Format("Adding global menu ""{0}""", menu.Header), Me.GetType.Name)
    Dim result As Boolean = True

    For Each menuItem As IMenuItemPresenter In menu.Children
      Dim menuItemName As String = String.Format("{0}@{1}", menuItem.Header, menu.Header)

      Dim callbacks = RegisterCommand(menuItem)

      ' For the path "App.File.Export" this gives "App.File.Export.Icon.bmp". The name is recorded
      ' whether or not the item is later created.
      Dim bitmapResourceName As String = String.Format("{0}.Icon.bmp", menuItem.LocalizationPath)

      _requiredImageFileNames.Add(bitmapResourceName)

      Dim pos As Integer = If(menuItem.Position, -1)
      Dim created As Boolean = Me.CreateGlobalMenu(menuItemName, callbacks.CallbackMethodName, callbacks.EnableMethodName, menuItem.ToolTip, pos, bitmapResourceName)
      result = result And created

      If created Then
        ' Only created items are recorded, so RemoveGlobalMenus removes just those.
        _globalMenus.Add(menuItemName, callbacks.CallbackMethodName)
      End If
    Next

    Return result
  End Function

  Private Sub RemoveGlobalMenus()
    For Each namedCallback As KeyValuePair(Of String, String) In _globalMenus
      Dim menuName As String = namedCallback.Key
      Dim callbackMethodName As String = namedCallback.Value
      RemoveGlobalMenu(menuName, callbackMethodName)
    Next
  End Sub

  ''' <summary>
  ''' The same item is added for no document, part, assembly and drawing documents. And evaluates
  ''' every call, so all four are attempted, and the result is True only if each one succeeded.
  ''' </summary>
  Private Function CreateGlobalMenu(menuName As String, callbackMethodName As String, enableMethodName As String, toolTip As String, position As Integer, bitmapResourceName As String) As Boolean
    Trace.TraceInformation(String.Format("Adding global menu item ""{0}""", menuName), Me.GetType.Name)
    Dim addin As AddinBase = Me.Parent
    Dim addinId As Integer = addin.AddinId
    ' The bitmap resource is copied to a temporary file, because AddMenuItem3 takes a file name.
    Dim smallIconFileName As String = addin.BitmapHandler.CreateTemporaryFileFromResourceBitmap(bitmapResourceName)

    Dim swApp = Me.Parent.SolidWorks

    Dim result As Boolean = swApp.AddMenuItem3(swconst.swDocumentTypes_e.swDocNONE, addinId, menuName, position, callbackMethodName, enableMethodName, toolTip, smallIconFileName)
    result = result And swApp.AddMenuItem3(swconst.swDocumentTypes_e.swDocPART, addinId, menuName, position, callbackMethodName, enableMethodName, toolTip, smallIconFileName)
    result = result And swApp.AddMenuItem3(swconst.swDocumentTypes_e.swDocASSEMBLY, addinId, menuName, position, callbackMethodName, enableMethodName, toolTip, smallIconFileName)
    result = result And swApp.AddMenuItem3(swconst.swDocumentTypes_e.swDocDRAWING, addinId, menuName, position, callbackMethodName, enableMethodName, toolTip, smallIconFileName)

    swApp = Nothing

    Return result
  End Function

  ''' <summary>
  ''' Removes the item for the same four document types, matching it by the menu name and callback
  ''' name recorded at creation.
  ''' </summary>
  Private Function RemoveGlobalMenu(menuName As String, callbackMethodName As String) As Boolean
    Dim swApp = Me.Parent.SolidWorks

    Dim result As Boolean = True
    result = result Or swApp.RemoveMenu(swconst.swDocumentTypes_e.swDocNONE, menuName, callbackMethodName)
    result = result Or swApp.RemoveMenu(swconst.swDocumentTypes_e.swDocPART, menuName, callbackMethodName)
    result = result Or swApp.RemoveMenu(swconst.swDocumentTypes_e.swDocASSEMBLY, menuName, callbackMethodName)
    result = result Or swApp.RemoveMenu(swconst.swDocumentTypes_e.swDocDRAWING, menuName, callbackMethodName)
    swApp = Nothing

    Return result
  End Function

  ''' <summary>
  ''' Each direct child is added once, in order. A child with children passes the first test because
  ''' its own Flatten result is not empty, and a leaf passes the inner test. The whole subtree below
  ''' each child is walked to make this decision.
  ''' </summary>
  Private Function Flatten(menuItem As IMenuItemPresenter) As List(Of IMenuItemPresenter)
    Dim list As New List(Of IMenuItemPresenter)

    For Each subItem In menuItem.Children
      If Flatten(subItem).Count > 0 Then
        list.Add(subItem)
      Else
        If subItem.Children.Count = 0 Then
          list.Add(subItem)
        Else
          list.AddRange(Flatten(subItem))
        End If

      End If
    Next

    Return list

  End Function


  Friend Function RegisterCommand(menuItem As IMenuItemPresenter) As CallbackInfo
    'Callback and enable method need to be unique for each command manager.
    Dim invokeMethodName As String = String.Format("{0}_Invoke", menuItem.LocalizationPath.Replace("."c, "_"c))
    ' On a clash, a counter starting at 1 is inserted before the suffix until the name is unused.
    ' The second "App.File.Save" gets "App_File_Save1_Invoke" and the third gets
    ' "App_File_Save2_Invoke".
    If _callbackMethods.ContainsKey(invokeMethodName) Then
      Dim index As Integer = 0
      Dim methodPrefix As String = menuItem.LocalizationPath.Replace("."c, "_"c)

      Do
        index += 1
        invokeMethodName = String.Format("{0}{1}_Invoke", methodPrefix, index)
      Loop While _callbackMethods.ContainsKey(invokeMethodName)

      _callbackMethods.Add(invokeMethodName, menuItem)
    Else
      _callbackMethods.Add(invokeMethodName, menuItem)
    End If

    Dim enableCallbackName As String = String.Format("{0}_Enable", menuItem.LocalizationPath.Replace("."c, "_"c))
    ' Enable names follow the same pattern in their own dictionary, for example
    ' "App_File_Save1_Enable".
    If _enableMethods.ContainsKey(enableCallbackName) Then
      Dim i As Integer = 0
      Dim methodPrefix As String = menuItem.LocalizationPath.Replace("."c, "_"c)
      Do
        i += 1
        enableCallbackName = String.Format("{0}{1}_Enable", methodPrefix, i)
      Loop While _enableMethods.ContainsKey(enableCallbackName)
      _enableMethods.Add(enableCallbackName, menuItem)
    Else
      _enableMethods.Add(enableCallbackName, menuItem)
    End If

    ' The CallbackInfo constructor rejects empty names; both names built here always have a
    ' suffix.
    Return New CallbackInfo(invokeMethodName, enableCallbackName)
  End Function

  Public Sub InvokeCommand(commandName As String)
    ' A command whose presenter cannot execute is ignored silently, while an unknown name throws.
    If _callbackMethods.ContainsKey(commandName) Then
      Dim menuItem As IMenuItemPresenter = _callbackMethods(commandName)
      If menuItem.CanExecute(Nothing) Then
        menuItem.Execute(Nothing)
      End If
    Else
      Throw New CallbackMethodNotRegisteredException(commandName)
    End If

  End Sub

  ''' <summary>
  ''' Executable and checked gives EnabledAndSelected, executable alone gives Enabled, and anything
  ''' else gives DeselectedAndDisabled. An unknown name throws instead of returning a state.
  ''' </summary>
  Public Function GetCommandState(commandName As String) As CommandItemState
    Dim result As CommandItemState
    If _enableMethods.ContainsKey(commandName) Then
      Dim MenuItem As IMenuItemPresenter = _enableMethods(commandName)
      If MenuItem.CanExecute(Nothing) Then
        If MenuItem.IsChecked Then
          result = CommandItemState.EnabledAndSelected
        Else
          result = CommandItemState.Enabled
        End If
      Else
        result = CommandItemState.DeselectedAndDisabled
      End If
    Else
      Throw New CallbackMethodNotRegisteredException(commandName)
    End If
    Return result
  End Function

  Public Sub CopyRequiredMethodImplementationsToClipboard()
    ' Both dictionaries are read as they are now, so the output covers every name registered so
    ' far, numbered duplicates included.
    Dim invokeCallbackNames = _callbackMethods.Keys.ToArray
    Dim enableCallbackNames = _enableMethods.Keys.ToArray
    Dim generator As New CodeDomCallbackCodeGenerator(invokeCallbackNames, _
                                                      enableCallbackNames, _
                                                      "VB")
    ' System.Windows.Clipboard must be called on an STA thread.
    System.Windows.Clipboard.SetText(generator.GenerateSampleCode)

  End Sub


  Public Sub CopyRequiredImageFileNamesToClipboard()
    Dim sb As New System.Text.StringBuilder
    ' One resource name per line, in the order AddGlobalMenu requested them.
    For Each fileDirectory In _requiredImageFileNames
      sb.AppendLine(fileDirectory)
    Next
    System.Windows.Clipboard.SetText(sb.ToString())
  End Sub


  ''' <summary>
  ''' Strips the longest common leading text from every string, so {"A.B.Cat", "A.B.Dog"} shares
  ''' "A.B." and yields {"Cat", "Dog"}. Characters are compared one by one against the first string,
  ''' and the comparison stops at the first mismatch or at the end of a shorter string. A string
  ''' equal to the common prefix becomes empty. Reading strings(0)(0) requires at least one string,
  ''' and the first string must not be empty.
  ''' </summary>
  Private Function RemoveCommonNamespaceFrom(strings As IEnumerable(Of String)) As IEnumerable(Of String)
    Dim sb As New System.Text.StringBuilder
    Dim i As Integer = 0
    Do
      Dim c As Char = strings(0)(i)
      Dim mismatch As Boolean = False
      For x As Integer = 1 To strings.Count - 1
        If i >= strings(x).Length OrElse Not c = strings(x)(i) Then
          mismatch = True
          Exit For
        End If
      Next

      If mismatch Then
        Exit Do
      End If

      sb.Append(c)
      i += 1
    Loop Until i >= strings(0).Length

    Dim result As New List(Of String)

    For Each bitmapClass As String In strings
      ' Every string begins with the prefix just built, so cutting its length removes exactly that
      ' prefix.
      result.Add(bitmapClass.Substring(sb.Length))
    Next

    Return result
  End Function


  ''' <summary>
  ''' Terminate runs only on the first call; later calls only set the flag again.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      Terminate()
    End If
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  Private disposedValue As Boolean ' To detect redundant calls

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region


End Class
