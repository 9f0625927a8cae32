''' <summary>
''' Builds the top-level command tab sets of the user interface. Each class passes the application
''' to the menu presenter base, keeps the application presenter for later lookups, and fills its
''' Children with the tabs or menus it offers. CommandTabs offers Home and Help plus an optional
''' Debug tab. WorkerCommandTabs offers only the worker home tab, and AddinCommandTabs offers only a
''' help menu. Every child gets this object as its parent along with the same application presenter,
''' so the tabs reach the application through it.
''' </summary>
Public Class CommandTabs
    Inherits SolbeLia.Library.MenuItemPresenterBase
    '############################################################################################################
    'Private Variables
    '############################################################################################################
    Private _applicationPresenter As ApplicationPresenter

    '############################################################################################################
    'Constructor
    '############################################################################################################
    Public Sub New(applicationPresenter As ApplicationPresenter)
        ' WorkerCommandTabs passes this same identifier string to its base constructor, so both
        ' tab sets give the base class one name.
        MyBase.New(applicationPresenter.Application, "MainUserInterface.CommandTabs")
        ' Kept so that the ApplicationPresenter property can return it; the children are handed
        ' the same object directly.
        _applicationPresenter = applicationPresenter
        ' Tabs are added in this order: Home, then Help, then Debug when it is enabled.
        Children.Add(New HomeTab(Me, _applicationPresenter))
        Children.Add(New HelpTab(Me, _applicationPresenter))
        Dim mysettings As RegistrySettings = TryCast(applicationPresenter.Application.Settings, RegistrySettings)
        ' The Debug tab is added only when the ShowDebugMenu setting is on; otherwise the set ends
        ' with Help.
        If (mysettings.ShowDebugMenu) Then
            Children.Add(New DebugTab(Me, _applicationPresenter))
        End If
    End Sub

    '########################################################################################################################
    'Public Intefaces
    '########################################################################################################################
    Public ReadOnly Property ApplicationPresenter() As ApplicationPresenter
        Get
            Return _applicationPresenter
        End Get
    End Property
End Class


''' <summary>
''' A reduced tab set with a single worker home tab and no Help or Debug tab at this level.
''' </summary>
Public Class WorkerCommandTabs
    Inherits SolbeLia.Library.MenuItemPresenterBase
    '############################################################################################################
    'Private Variables
    '############################################################################################################
    Private _applicationPresenter As ApplicationPresenter
    
    '############################################################################################################
    'Constructor
    '############################################################################################################
    Public Sub New(applicationPresenter As ApplicationPresenter)
        MyBase.New(applicationPresenter.Application, "MainUserInterface.CommandTabs")
        _applicationPresenter = applicationPresenter
        Children.Add(New WorkerHomeTab(Me, _applicationPresenter))
    End Sub
    
    '########################################################################################################################
    'Public Intefaces
    '########################################################################################################################
    Public ReadOnly Property ApplicationPresenter() As ApplicationPresenter
        Get
            Return _applicationPresenter
        End Get
    End Property
End Class

Public Class AddinCommandTabs
    Inherits SolbeLia.Library.MenuItemPresenterBase

    '############################################################################################################
    'Private Variables
    '############################################################################################################
    Private _applicationPresenter As ApplicationPresenter

    '############################################################################################################
    'Constructor
    '############################################################################################################
    Public Sub New(applicationPresenter As ApplicationPresenter)
        ' Unlike the other two sets, this one passes no identifier string to the base constructor.
        MyBase.New(applicationPresenter.Application)
        _applicationPresenter = applicationPresenter
        Children.Add(New HelpMenu(Me, _applicationPresenter))
    End Sub

    '########################################################################################################################
    'Public Intefaces
    '########################################################################################################################
    Public ReadOnly Property ApplicationPresenter() As ApplicationPresenter
        Get
            Return _applicationPresenter
        End Get
    End Property
End Class
