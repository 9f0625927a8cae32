' Adds menu-specific state to a command presenter: an optional ordering position, a collection of
' child menu items, and a checked state that stays false unless a subclass overrides it. The
' constructors pass the parent, localization path and help topic to the base class, and they store
' a position only when one is given. Disposal tears down the whole subtree.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' MenuItemPresenter Class
''' </summary>
Public Class MenuItemPresenterBase
    Inherits CommandPresenterBase
    Implements IMenuItemPresenter

    Public Sub New()
    End Sub

    Public Sub New(ByVal localizationPath As String)
        MyBase.New(localizationPath)
    End Sub

    Public Sub New(ByVal position As Integer)
        MyBase.New
        _position = position
    End Sub

    Public Sub New(ByVal position As Integer, ByVal localizationPath As String, ByVal helpTopic As String)
        ' No parent is passed, so this item is built as a top-level entry with an explicit
        ' position.
        MyBase.New(Nothing, localizationPath, helpTopic)
        _position = position
    End Sub

    Public Sub New(ByVal parent As IMenuItemPresenter)
        MyBase.New(parent)
    End Sub

    Public Sub New(ByVal parent As IMenuItemPresenter, ByVal localizationPath As String)
        MyBase.New(parent, localizationPath)
    End Sub

    Public Sub New(ByVal parent As IMenuItemPresenter, ByVal localizationPath As String, ByVal helpTopic As String)
        MyBase.New(parent, localizationPath, helpTopic)
    End Sub

    Public Sub New(ByVal parent As IMenuItemPresenter, ByVal position As Integer)
        MyBase.New(parent)
        _position = position
    End Sub

    ''' <summary>
    ''' This is Nothing when the item was built by a constructor that takes no position.
    ''' </summary>
    Public ReadOnly Property Position As Integer? Implements IMenuItemPresenter.Position
        Get
            Return _position
        End Get
    End Property

    Public ReadOnly Property Children() As MenuItemPresenterCollection Implements IMenuItemPresenter.Children
        Get
            Return _children
        End Get
    End Property

    Public Overridable ReadOnly Property IsChecked As Boolean Implements IMenuItemPresenter.IsChecked
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Disposing
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Call the base class Dispose implementation
        MyBase.Dispose(disposing)

        ' Dispose all children
        For Each menuItem As IMenuItemPresenter In Children.ToArray()
            ' The loop runs over a ToArray copy, so a child that changes the collection while
            ' disposing does not break it; each child in turn disposes its own children.
            menuItem.Dispose()
        Next

        Children.Clear()
    End Sub


    Private _position As Integer?

    ''' <summary>
    ''' Children
    ''' </summary>
    Private ReadOnly _children As New MenuItemPresenterCollection()

End Class
