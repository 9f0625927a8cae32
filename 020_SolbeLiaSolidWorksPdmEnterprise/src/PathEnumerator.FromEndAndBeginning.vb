''' <summary>
''' Path wrapper so we can iterate through the parent folders of a path
''' </summary>
Partial Public Class PathEnumerator

    ''' <summary>
    ''' Yields parent folders from the deepest up, so "C:\A\B\f.txt" gives "C:\A\B", "C:\A", "C:".
    ''' The position lives in fields, and each run starts again from the path.
    ''' </summary>
    Public Iterator Function FromEnd() As IEnumerable(Of String)
        _currentValue = _path

        Do
            _index = _currentValue.LastIndexOf(IO.Path.DirectorySeparatorChar)
            If _index > 0 Then
                _currentValue = _currentValue.Substring(0, _index)
                Yield _currentValue
            Else
                _currentValue = Nothing
                Exit Do
            End If
        Loop
    End Function

    ''' <summary>
    ''' Yields parent folders from the top down and skips the part before the first separator, so
    ''' the same path gives "C:\A", "C:\A\B".
    ''' </summary>
    Public Iterator Function FromBeginning() As IEnumerable(Of String)
        _currentValue = _path
        _index = _currentValue.IndexOf(IO.Path.DirectorySeparatorChar)

        Do
            _index = _path.IndexOf(IO.Path.DirectorySeparatorChar, _index + 1)
            If _index > 0 Then
                _currentValue = _path.Substring(0, _index)
            Else
                _currentValue = Nothing
                Exit Do
            End If
            Yield _currentValue
        Loop
    End Function

End Class
