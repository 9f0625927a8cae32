' Yields one stored command exactly once, keeping the link mode it was created with alongside it.
' Each enumeration step is passed to an internal list enumerator.
Imports SolbeLia.Interfaces.Cad

Public Class LinkModeCommandEnumerator
    Inherits CommandEnumerator
    Private _linkMode As LinkMode
    Private _command As Command
    Private _enumerator As IEnumerator(Of Command)

    Friend Sub New(linkMode As LinkMode, command As Command)
        _linkMode = linkMode
        _command = command
        ' A one-element list makes the first MoveNext return True and every later one False. The
        ' interface-typed field boxes the list's structure enumerator, so its position carries
        ' over between calls.
        _enumerator = New List(Of Command)(New Command() {command}).GetEnumerator
    End Sub

    Public ReadOnly Property LinkMode As LinkMode
        Get
            Return _linkMode
        End Get
    End Property

    Public ReadOnly Property Command As Command
        Get
            Return _command
        End Get
    End Property

    Public Overrides ReadOnly Property Current As Command
        Get
            Return _enumerator.Current
        End Get
    End Property

    Public Overrides Function MoveNext() As Boolean
        Return _enumerator.MoveNext
    End Function

    Protected Overrides Sub Reset()
        _enumerator.Reset()
    End Sub

    Protected Overrides ReadOnly Property IEnumerator_Current As Object
        Get
            Return _enumerator.Current
        End Get
    End Property
End Class
