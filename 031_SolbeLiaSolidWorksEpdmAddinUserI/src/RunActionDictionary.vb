''' <summary>
''' Allows data exchange between tasks
''' </summary>
Public Class RunActionDictionary

    Private _dictionary As New Dictionary(Of String, Object)

    ''' <summary>
    ''' Sets or overwrites a value at the key
    ''' </summary>
    Public Sub SetValue(key As String, value As Object)
        ' Adds a new key or overwrites an existing one, so the last writer wins.
        If Not _dictionary.ContainsKey(key) Then
            _dictionary.Add(key, value)
            Exit Sub
        End If

        _dictionary(key) = value
    End Sub

    ''' <summary>
    ''' Returns a value from the key
    ''' </summary>
    Public Function GetValue(Of T As Class)(key As String) As T

        ' Returns Nothing both for a missing key and for a value that is not a T. T must be a
        ' class, so stored value types cannot be read back.
        If _dictionary.ContainsKey(key) Then
            Return TryCast(_dictionary(key), T)
        End If

        Return Nothing
    End Function
End Class
