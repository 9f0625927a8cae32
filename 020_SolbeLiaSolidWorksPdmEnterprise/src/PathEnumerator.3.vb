' Lists the ancestor prefixes of a separator-delimited path, never the path itself: UpwardPath
' from longest to shortest, DownwardPath from shortest to longest. Both are lazy iterators, so
' each enumeration rescans the string.
Imports System.IO

Public Class PathEnumerator
    Public Shared ReadOnly Iterator Property UpwardPath(ByVal path As String) As IEnumerable(Of String)
        Get
            Dim currentValue As String = path
            Dim index As Int32

            Do
                If currentValue Is Nothing Then currentValue = path
                index = currentValue.LastIndexOf(IO.Path.DirectorySeparatorChar)

                ' Index 0 also ends the loop, so \a\b\c yields \a\b then \a, and never the bare
                ' root.
                If (index > 0) Then
                    currentValue = currentValue.Substring(0, index)
                    Yield currentValue
                Else
                    currentValue = Nothing
                End If
            Loop While currentValue IsNot Nothing

        End Get
    End Property
    Public Shared ReadOnly Iterator Property DownwardPath(ByVal path As String) As IEnumerable(Of String)
        Get
            Dim currentValue As String = path
            Dim index As Int32 = currentValue.IndexOf(IO.Path.DirectorySeparatorChar)

            Do
                If currentValue Is Nothing Then
                    currentValue = path
                    index = currentValue.IndexOf(IO.Path.DirectorySeparatorChar)
                End If
                ' Searching past the first separator skips it, so \a\b\c yields \a then \a\b,
                ' while a relative a\b\c yields only a\b.
                index = path.IndexOf(IO.Path.DirectorySeparatorChar, index + 1)

                If (index > 0) Then
                    currentValue = path.Substring(0, index)
                Else
                    currentValue = Nothing
                    ' Continue Do goes to the While test, which ends the loop without yielding.
                    Continue Do
                End If

                Yield currentValue
            Loop While currentValue IsNot Nothing

        End Get
    End Property
End Class
