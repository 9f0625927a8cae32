' Base for commands that act on a ServicePresenter: it keeps the owning presenter for subclasses
' and sets the header and tooltip the command shows.
Imports System
Imports SolbeLia.Library

Public Class ServicePresenterCommand : Inherits CommandPresenterBase
    Private _parent As ServicePresenter
    Public Sub New(parent As ServicePresenter, header As String, tooltip As String)
        _parent = parent

        Me.Header = header
        Me.ToolTip = tooltip
    End Sub

    Public ReadOnly Property ServicePresenter() As ServicePresenter
        Get
            Return Me._parent
        End Get

    End Property

End Class
