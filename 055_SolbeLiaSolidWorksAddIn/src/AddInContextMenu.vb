' Wraps one SolidWorks context-menu command group for an add-in. Initialize creates the group
' through the add-in's command manager, applies the four icon strings and starts an empty command
' dictionary. AddMenuItem adds commands to that group, keyed by their Id, and Terminate clears the
' dictionary and removes the group by its menu id. Initialize must run before Activate,
' AddMenuItem or Terminate, because all three use the group or the dictionary it creates. Calling
' Initialize again first tears down the existing group.
Option Strict On
Option Explicit On

Public Class AddInContextMenu

#Region "Private Variables"

    Private _addin As AddinBase
    Private _contextMenu As Global.SolidWorks.Interop.sldworks.CommandGroup
    Private _smallMainIcon As String
    Private _largeMainIcon As String
    Private _smallIconList As String
    Private _largeIconList As String
    Private _menuId As Integer

    Private _menuItems As Dictionary(Of String, SolbeLia.Interfaces.Application.ICustomCommand)

#End Region

#Region "Constructor"

    Friend Sub New(smallMainIcon As String, largeMainIcon As String, smallIconList As String, largeIconList As String, addin As AddinBase, menuId As Integer)
        _smallMainIcon = smallMainIcon
        _largeMainIcon = largeMainIcon
        _smallIconList = smallIconList
        _largeIconList = largeIconList
        _addin = addin
        _menuId = menuId
    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property MenuId As Integer
        Get
            Return _menuId
        End Get
    End Property

    Private ReadOnly Property CommandManager As Global.SolidWorks.Interop.sldworks.CommandManager
        Get
            ' The command manager is looked up again from the add-in on every access, using the
            ' add-in's AddinId, rather than being cached.
            Return _addin.SolidWorks.GetCommandManager(_addin.AddinId)
        End Get
    End Property

    Friend Property MenuItems As Dictionary(Of String, SolbeLia.Interfaces.Application.ICustomCommand)
        Get
            Return _menuItems
        End Get
        Set(value As Dictionary(Of String, SolbeLia.Interfaces.Application.ICustomCommand))
            _menuItems = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Sub Initialize()
        ' A repeated Initialize removes the previous group and its items first, so the same menu
        ' id is not added twice.
        If _contextMenu IsNot Nothing Then
            Terminate()
        End If
        _contextMenu = Me.CommandManager.AddContextMenu(_menuId, "ObveVik Commands")
        _contextMenu.SelectType = -3
        _contextMenu.SmallMainIcon = _smallMainIcon
        _contextMenu.LargeMainIcon = _largeMainIcon
        _contextMenu.SmallIconList = _smallIconList
        _contextMenu.LargeIconList = _largeIconList
        _menuItems = New Dictionary(Of String, SolbeLia.Interfaces.Application.ICustomCommand)()
    End Sub

    Public Function Activate() As Boolean
        Return _contextMenu.Activate()
    End Function

    Public Sub Terminate()
        ' Needs a prior Initialize, because only Initialize creates the dictionary. The group is
        ' removed by _menuId, the same id it was created with.
        _menuItems.Clear()
        Me.CommandManager.RemoveCommandGroup2(_menuId, False)
        _contextMenu = Nothing
    End Sub

    <System.CLSCompliant(False)>
    Public Sub AddMenuItem(menuItem As SolbeLia.Interfaces.Application.ICustomCommand, commandId As Integer)
        ' Only the first item with a given Id creates a SolidWorks command item. A later item with
        ' the same Id only replaces the dictionary entry, so the menu keeps the first item's text
        ' and callbacks.
        If Not (_menuItems.ContainsKey(menuItem.Id)) Then
            Dim text As String = menuItem.Header
            Dim description As String = menuItem.ToolTip
            Dim hint As String = menuItem.ToolTip
            Dim menuItemType As Global.SolidWorks.Interop.swconst.swCommandItemType_e = Global.SolidWorks.Interop.swconst.swCommandItemType_e.swMenuItem Or Global.SolidWorks.Interop.swconst.swCommandItemType_e.swToolbarItem
            ' The Id is embedded in both callback strings. For example, Id "Export" gives
            ' "OnContextMenuItemClicked(Export)" and "IsContextMenuItemEnabled(Export)". The
            ' tooltip serves as both description and hint, and the menu and toolbar flags are
            ' combined into one integer.
            _contextMenu.AddCommandItem2(text, -1, description, hint, 0, "OnContextMenuItemClicked(" + menuItem.Id + ")", "IsContextMenuItemEnabled(" + menuItem.Id + ")", commandId, CInt(menuItemType))
        End If
        _menuItems(menuItem.Id) = menuItem
    End Sub

#End Region

End Class
