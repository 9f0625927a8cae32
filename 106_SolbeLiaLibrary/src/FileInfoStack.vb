' Holds a bounded, most-recent-first list of existing files that round-trips through a
' semicolon-separated string. Push moves an already listed path to the top, comparing full paths
' without regard to case, and drops the bottom entry when the list is full. Push and Pop raise
' StackChanged.
Imports System.IO
Imports System.Text

Public Class FileInfoStack
    Inherits Stack(Of FileInfo)

    Private _maxCount As Integer

    ''' <summary>
    ''' Keeps only the first maxCount entries and reverses them, so the first entry is pushed last
    ''' and ends on top: "a;b;c" enumerates a, b, c. Empty entries and paths not found on disk are
    ''' skipped.
    ''' </summary>
    Public Sub New(listString As String, maxCount As Integer)
        _maxCount = maxCount
        If listString.Length > 0 Then
            Dim a = listString.Split(";".ToCharArray)
            a = a.Take(_maxCount).ToArray()
            Array.Reverse(a)
            For Each s As String In a
                If Array.IndexOf(a, s) > (_maxCount - 1) Then
                    Exit For
                End If
                If String.IsNullOrEmpty(s) = False Then
                    If File.Exists(s) Then
                        Dim fi As New FileInfo(s)
                        Push(New FileInfo(s))
                    End If
                End If
            Next
        End If
    End Sub

    Public Function Contains(fileInfo As FileInfo) As Boolean
        Dim r = From fi As FileInfo In Me Where fi.FullName.Equals(fileInfo.FullName, StringComparison.CurrentCultureIgnoreCase) Select fi
        Return r.Count > 0
    End Function

    ''' <summary>
    ''' Enumeration runs top to bottom, so the reversed copy re-pushes the bottom entry first and
    ''' keeps the order; it uses the base Push, so no StackChanged is raised here.
    ''' </summary>
    Public Overloads Sub Remove(fileInfo As FileInfo)
        Dim l As List(Of FileInfo) = Me.ToList() ' Make a copy
        l.Reverse() ' We will lose the order when adding back to stack

        Me.Clear()
        For Each fi As FileInfo In l
            If fi.FullName.Equals(fileInfo.FullName, StringComparison.CurrentCultureIgnoreCase) = False Then
                MyBase.Push(fi)
            End If
        Next
    End Sub
    Public Overloads Sub Push(fileInfo As FileInfo)
        ' Enumeration starts at the top, so Last is the oldest entry, and it is dropped when the
        ' list is full.
        ' A path already listed moves to the top instead of appearing twice.
        If Contains(fileInfo) Then
            Remove(fileInfo)
        End If
        If Count >= _maxCount Then
            Remove(Me.Last())
        End If
        MyBase.Push(fileInfo)
        OnStackChanged(EventArgs.Empty)
    End Sub
    Public Overloads Function Pop() As FileInfo
        Pop = MyBase.Pop
        OnStackChanged(EventArgs.Empty)
    End Function

    Public Event StackChanged As EventHandler

    Protected Sub OnStackChanged(e As EventArgs)
        RaiseEvent StackChanged(Me, e)
    End Sub

    Public Overrides Function ToString() As String
        Dim s As New StringBuilder
        For Each fi As FileInfo In Me
            s.Append(fi.FullName)
            ' Every entry except the bottom one gets a trailing separator, so entries a, b give
            ' "a;b" and an empty stack gives an empty string.
            If fi Is Me.Last Then
            Else
                s.Append(";")
            End If
        Next
        Return s.ToString
    End Function
End Class
