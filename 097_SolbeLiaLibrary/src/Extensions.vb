' Menu item presenters are built on the command presenter base, and each one holds a list of child
' presenters and an optional ordering position. The constructors chain down to either a service
' container or a parent presenter. When no localization path or help topic is given, both default
' to an empty string. Only the overloads that take a position set it. Disposing a presenter also
' disposes its children and then empties the list. The separator type adds nothing beyond a
' constructor that takes a service container.
Imports SolbeLia.Interfaces.Application

Public Class MenuItemPresenterBase
    Inherits CommandPresenterBase
    Implements IMenuItemPresenter

#Region " Private Members "
    Private ReadOnly _children As New MenuItemPresenterCollection
    ''' <summary>
    ''' This stays Nothing unless one of the position overloads is used; because it is ReadOnly, it
    ''' can be set only in a constructor, after the chained call returns.
    ''' </summary>
    Private ReadOnly _position As Integer?
#End Region

#Region "IMenuItemPresenter"
    Public ReadOnly Property Children() As MenuItemPresenterCollection Implements IMenuItemPresenter.Children
        Get
            Return _children
        End Get
    End Property

    Public ReadOnly Property Position() As System.Nullable(Of Integer) Implements IMenuItemPresenter.Position
        Get
            Return _position
        End Get
    End Property

    ''' <summary>
    ''' The base always reports False; subclasses override this to report a checked state.
    ''' </summary>
    Public Overridable ReadOnly Property IsChecked() As Boolean Implements IMenuItemPresenter.IsChecked
        Get
            Return False
        End Get
    End Property
#End Region

    Public Sub New(serviceContainer As IServiceContainer)
        Me.New(serviceContainer, String.Empty)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, localizationPath As String)
        Me.New(serviceContainer, localizationPath, String.Empty)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, localizationPath As String, helpTopic As String)
        MyBase.New(serviceContainer, localizationPath, helpTopic)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, position As Integer)
        Me.New(serviceContainer)
        _position = position
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, position As Integer, localizationPath As String, helpTopic As String)
        Me.New(serviceContainer, localizationPath, helpTopic)
        _position = position
    End Sub

    Public Sub New(parent As IMenuItemPresenter)
        Me.New(parent, String.Empty)
    End Sub

    Public Sub New(parent As IMenuItemPresenter, localizationPath As String)
        Me.New(parent, localizationPath, String.Empty)
    End Sub

    Public Sub New(parent As IMenuItemPresenter, localizationPath As String, helpTopic As String)
        MyBase.New(parent, localizationPath, helpTopic)
    End Sub

    Public Sub New(parent As IMenuItemPresenter, position As Integer)
        Me.New(parent)
        _position = position
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base is disposed first; after that, each child is disposed in turn.
        MyBase.Dispose(disposing)
        ' The loop runs over a copy, so it is not disturbed if the collection changes while a
        ' child is disposed; each child must implement IDisposable or the cast throws.
        For Each child As IMenuItemPresenter In Children.ToArray
            CType(child, IDisposable).Dispose()
        Next
        ' Clearing after disposal leaves no disposed child reachable through Children.
        Children.Clear()
    End Sub

End Class

Public Class MenuSeparatorPresenter
    Inherits MenuItemPresenterBase
    Public Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub
End Class
