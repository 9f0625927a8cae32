''' <summary>
''' Asks the view to move the focus to one item of a parameter link type, as when a type activates
''' its first selection item.
''' </summary>
Public Class RequestChangeFocusEventArgs
    Inherits EventArgs

    Private _item As ParameterLinkItem

    Public Sub New(ByVal item As ParameterLinkItem)
        _item = item
    End Sub

    Public ReadOnly Property Item() As ParameterLinkItem
        Get
            Return _item
        End Get
    End Property

End Class
