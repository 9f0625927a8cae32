' Wraps one native SolidWorks command group and fills it with commands from a list of menu item
' presenters. The owning CommandManager creates the native group, assigns its id and passes itself
' in. The constructor then registers each leaf item with that manager to get unique callback
' names, and adds a matching command item or spacer. Disposing only drops the native reference;
' the manager removes the group from SolidWorks by Id. CallbackInfo carries the pair of names
' returned by registration, and CallbackMethodNotRegisteredException reports a name the manager
' does not know.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports System.Collections.Generic
Imports System.Diagnostics
Imports sw = SolidWorks.Interop.sldworks
Imports swconst = SolidWorks.Interop.swconst
<CLSCompliant(False)>
Public Class CommandGroup
  Implements IDisposable

  Private _menuItems As IEnumerable(Of IMenuItemPresenter)

  Private _nativeGroup As sw.CommandGroup
  Private _commandManager As CommandManager

  Private _id As Integer

  Friend Sub New(parent As CommandManager, id As Integer, nativeGroup As sw.CommandGroup, menuItems As IEnumerable(Of IMenuItemPresenter))
    _commandManager = parent
    _id = id
    _nativeGroup = nativeGroup
    _menuItems = menuItems
    Initialize()
  End Sub

  Public ReadOnly Property Id As Integer
    Get
      Return _id
    End Get
  End Property

  Private Sub Initialize()
    Trace.TraceInformation(String.Format("Initializing command group {0}", _id), Me.GetType.Name)

    ' Counts only the commands actually added, so a separator does not shift the index passed to
    ' later items. With items [Open, separator, Save], Open gets 0 and Save gets 1.
    Dim nonseparatorMenuItemIndex As Integer = 0
    'Note that command group menu position index starts at zero.
    For i As Integer = 0 To _menuItems.Count - 1
      Dim menuItem = _menuItems(i)

      'Do not create commands for items with children.
      If menuItem.Children.Count = 0 Then

        If menuItem.GetType Is GetType(MenuSeparatorPresenter) Then
          ' A separator becomes a spacer in both the menu and the toolbar, and no callbacks are
          ' registered for it.
          _nativeGroup.AddSpacer2(-1, swconst.swCommandItemType_e.swMenuItem Or swconst.swCommandItemType_e.swToolbarItem)
          Continue For
        End If

        ' Registration must come before AddCommandItem2, because the native item is bound to the
        ' invoke and enable method names it returns.
        Dim callbacks = _commandManager.RegisterCommand(menuItem)

        Dim itemType As swconst.swCommandItemType_e = swconst.swCommandItemType_e.swMenuItem Or swconst.swCommandItemType_e.swToolbarItem

        ' An item without a Position is passed as -1.
        Dim position As Integer = If(menuItem.Position, -1)

        Trace.TraceInformation(String.Format("Adding command {0}", menuItem.Header), Me.GetType.Name)
        _nativeGroup.AddCommandItem2(menuItem.Header,
                                     position,
                                     menuItem.ToolTip,
                                     menuItem.Header,
                                     nonseparatorMenuItemIndex,
                                     callbacks.CallbackMethodName,
                                     callbacks.EnableMethodName, 0, itemType)

        ' Incremented only after a command is added, so the index stays in step with the commands
        ' and not with the raw list position.
        nonseparatorMenuItemIndex += 1
      End If
    Next
  End Sub

  Private Sub Terminate()
    ' Only the reference is dropped here; the native group is removed by CommandManager using Id.
    _nativeGroup = Nothing
  End Sub

  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Terminate runs at most once; repeated Dispose calls only set the flag again.
    If Not Me.disposedValue Then
      Terminate()
    End If
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class

Friend Structure CallbackInfo
  Private _callbackMethodName As String

  Private _enableMethodName As String

  Friend Sub New(callbackMethodName As String, enableMethodName As String)
    ' Both names are required because the native command item is bound to them, so an empty name
    ' fails here at construction.
    If String.IsNullOrEmpty(callbackMethodName) Then
      Throw New ArgumentException("callbackMethodName is null or empty.")
    End If
    If String.IsNullOrEmpty(enableMethodName) Then
      Throw New ArgumentException("enableMethodName is null or empty.")
    End If
    _callbackMethodName = callbackMethodName
    _enableMethodName = enableMethodName
  End Sub

  Public ReadOnly Property CallbackMethodName As String
    Get
      Return _callbackMethodName
    End Get
  End Property

  Public ReadOnly Property EnableMethodName As String
    Get
      Return _enableMethodName
    End Get
  End Property

  Public Overrides Function Equals(obj As Object) As Boolean
    Dim other As CallbackInfo = CType(obj, CallbackInfo)
    ' String.Equals compares ordinally, so two values are equal only when both names match
    ' exactly, case included; And evaluates both comparisons.
    Return String.Equals(_callbackMethodName, other._callbackMethodName) And String.Equals(_enableMethodName, other._enableMethodName)
  End Function

  Public Overrides Function GetHashCode() As Integer
    ' Equal values give equal hashes, since both are built from the same two names.
    Return _callbackMethodName.GetHashCode() Xor _enableMethodName.GetHashCode()
  End Function
End Structure

Public Class CallbackMethodNotRegisteredException
  Inherits SolidWorksAddinException


  Private _methodName As String

  Public Sub New(methodName As String)
    MyBase.New(String.Format("Callback method {0} is not registered. Please verify menu item layout is correct.", methodName))
    ' The name is kept so a caller can read which lookup failed without parsing the message.
    _methodName = methodName
  End Sub

  Public ReadOnly Property MethodName As String
    Get
      Return _methodName
    End Get
  End Property

End Class
