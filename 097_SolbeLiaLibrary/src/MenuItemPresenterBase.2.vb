' A menu item presenter built on the command presenter base, adding an optional position, a
' collection of child menu items and a checked state. Each constructor passes either a service
' container or a parent presenter to the base, with an optional localization path and help topic.
' Only the overloads that take a position store one. Disposal runs the base disposal first, then
' disposes every child, then empties the collection.
Imports SolbeLia.Interfaces.Application

Public Class MenuItemPresenterBase : Inherits CommandPresenterBase : Implements IMenuItemPresenter


#Region "ConstructorsDestructors"


    Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

    Sub New(serviceContainer As IServiceContainer, localizationPath As String)
        MyBase.New(serviceContainer, localizationPath)
    End Sub

    Sub New(serviceContainer As IServiceContainer, localizationPath As String, helpTopic As String)
        MyBase.New(serviceContainer, localizationPath, helpTopic)
    End Sub

    Sub New(serviceContainer As IServiceContainer, position As Integer)
        MyBase.New(serviceContainer)
        Me._position = position
    End Sub

    Sub New(serviceContainer As IServiceContainer, position As Integer, localizationPath As String, helpTopic As String)
        MyBase.New(serviceContainer, localizationPath, helpTopic)
        Me._position = position
    End Sub

    Sub New(parent As IMenuItemPresenter)
        MyBase.New(parent)
    End Sub

    Sub New(parent As IMenuItemPresenter, localizationPath As String)
        MyBase.New(parent, localizationPath)
    End Sub

    Sub New(parent As IMenuItemPresenter, localizationPath As String, helpTopic As String)
        MyBase.New(parent, localizationPath, helpTopic)
    End Sub

    Sub New(parent As IMenuItemPresenter, position As Integer)
        MyBase.New(parent)
        Me._position = position
    End Sub

#End Region

    ''' <summary>
    ''' Stays Nothing unless a position-taking constructor ran. Nothing here orders items by this
    ''' value.
    ''' </summary>
    Private _position As Integer?
    Private ReadOnly _children As New MenuItemPresenterCollection
    Public ReadOnly Property Position() As Integer? Implements IMenuItemPresenter.Position
        Get
            Return _position
        End Get
    End Property

    Public ReadOnly Property Children() As MenuItemPresenterCollection Implements IMenuItemPresenter.Children
        Get
            Return _children
        End Get
    End Property

    ''' <summary>
    ''' Always False at this level. Derived classes override it to report a checked state.
    ''' </summary>
    Public Overridable ReadOnly Property IsChecked() As Boolean Implements IMenuItemPresenter.IsChecked
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        ' ToArray takes a snapshot, so the loop is not invalidated if disposing a child changes
        ' _children.
        For Each child As IMenuItemPresenter In _children.ToArray()
            child.Dispose()
        Next

        ' Clearing after the loop drops the references to children that are already disposed.
        _children.Clear()
    End Sub

End Class
