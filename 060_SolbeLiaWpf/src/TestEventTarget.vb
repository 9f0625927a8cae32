''' <summary>
''' GetNextNumber returns 1, 2, 3 and so on for each instance.
''' </summary>
Public Class TestEventTarget
    Private _counter As Integer = 0
    Public Function GetNextNumber() As Integer
        _counter = _counter + 1
        Return _counter
    End Function
End Class
