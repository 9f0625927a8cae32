' Node of a menu tree: a name fixed at construction, an optional command to run, and a list of
' child nodes that starts empty.
Imports System.Windows.Input

Public Class MenuItemPresenter
    Private ReadOnly _name As String

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public Sub New(name As String)
        Children = New List(Of MenuItemPresenter)
        _name = name
    End Sub

    Public Property Command As System.Windows.Input.ICommand

    Public Property Children As List(Of MenuItemPresenter)
End Class
