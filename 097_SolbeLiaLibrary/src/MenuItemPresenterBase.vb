''' <summary>
''' Base class for presenters that represent
''' menu items and that act like a command.
''' </summary>
Public Class MenuItemPresenterBase
    Inherits CommandPresenterBase
    Implements Interfaces.Application.IMenuItemPresenter

    ''' <summary>
    ''' Stays Nothing unless one of the constructors that take a position sets it, so callers can
    ''' tell an explicit position from none.
    ''' </summary>
    Private ReadOnly _position As Integer?

    ''' <summary>
    ''' Every constructor creates its own empty child collection, so Children is never Nothing after
    ''' construction.
    ''' </summary>
    Private ReadOnly _children As Interfaces.Application.MenuItemPresenterCollection

    ' constructors and finalizers
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer)

        MyBase.New(serviceContainer)

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()

    End Sub

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                   localizationPath As String)

        MyBase.New(serviceContainer,
                   localizationPath)

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()

    End Sub

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                   localizationPath As String,
                   helpTopic As String)

        MyBase.New(serviceContainer,
                   localizationPath,
                   helpTopic)

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()

    End Sub

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                   position As Integer)

        MyBase.New(serviceContainer)

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()
        Me._position = position

    End Sub

    ''' <summary>
    ''' The only overload that combines an explicit position with a localization path and help
    ''' topic. The position is stored after the base constructor has run.
    ''' </summary>
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                   position As Integer,
                   localizationPath As String,
                   helpTopic As String)
        MyBase.New(serviceContainer,
                   localizationPath,
                   helpTopic)

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()
        Me._position = position

    End Sub

    ''' <summary>
    ''' The parent is handed to the base constructor as an ICommandPresenter. CType throws
    ''' InvalidCastException if the parent object does not also implement that interface.
    ''' </summary>
    Public Sub New(parent As Interfaces.Application.IMenuItemPresenter)

        MyBase.New(CType(parent,
                         Interfaces.Application.ICommandPresenter))

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()

    End Sub

    Public Sub New(parent As Interfaces.Application.IMenuItemPresenter,
                   localizationPath As String)

        MyBase.New(CType(parent,
                         Interfaces.Application.ICommandPresenter),
                         localizationPath)

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()

    End Sub

    Public Sub New(parent As Interfaces.Application.IMenuItemPresenter,
                   localizationPath As String,
                   helpTopic As String)

        MyBase.New(CType(parent,
                         Interfaces.Application.ICommandPresenter),
                         localizationPath,
                         helpTopic)

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()

    End Sub

    ''' <summary>
    ''' Records a position under a parent but takes no localization path or help topic, unlike the
    ''' other parent overloads.
    ''' </summary>
    Public Sub New(parent As Interfaces.Application.IMenuItemPresenter,
                   position As Integer)

        MyBase.New(CType(parent,
                         Interfaces.Application.ICommandPresenter))

        Me._children = New Interfaces.Application.MenuItemPresenterCollection()
        Me._position = position

    End Sub

    ' properties
    ''' <summary>
    ''' The zero based position of this menu item in the collection.
    ''' </summary>
    Public ReadOnly Property Position As Integer? Implements Interfaces.Application.IMenuItemPresenter.Position
        Get
            Return Me._position
        End Get
    End Property

    ''' <summary>
    '''  A collection of child menu items that belong 
    '''  to this menu item.
    ''' </summary>
    Public ReadOnly Property Children As Interfaces.Application.MenuItemPresenterCollection Implements Interfaces.Application.IMenuItemPresenter.Children
        Get
            Return Me._children
        End Get
    End Property

    ''' <summary>
    ''' Override this property for toggle menu items.
    ''' </summary>
    Public Overridable ReadOnly Property IsChecked As Boolean Implements Interfaces.Application.IMenuItemPresenter.IsChecked
        Get
            Return False
        End Get
    End Property

    ' methods
    ''' <summary>
    ''' Disposes this menu item and all its children
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)

        ' The base presenter is disposed first and the children afterwards. This runs whatever the
        ' disposing argument is.
        MyBase.Dispose(disposing)

        ' Children are disposed from an array copy, so a child that changes this collection while
        ' it is being disposed does not break the loop.
        For Each child As Interfaces.Application.IMenuItemPresenter In Me.Children.ToArray()

            child.Dispose()

        Next
        ' Emptying the collection leaves disposed presenters unreachable through this item.
        ' Children then reports no items to later callers.
        Me.Children.Clear()

    End Sub

End Class
