''' <summary>
''' Carries a single item of type T to event handlers and declares a matching handler delegate.
''' </summary>
Public Class ItemEventArgs(Of T)
    Private _item As T

    Public Sub New(item As T)
        _item = item
    End Sub

    Public ReadOnly Property Item() As T
        Get
            Return _item
        End Get
    End Property

    Public Delegate Sub ItemEventHandler(sender As Object, e As ItemEventArgs(Of T))
End Class
