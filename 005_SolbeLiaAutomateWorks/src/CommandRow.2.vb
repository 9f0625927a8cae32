' Picks command types by selection flags. The type list is resolved on first use, then each
' command type is yielded when a SelectionTypeAttribute on it shares a flag with the requested
' selection.
Imports SolbeLia.Library.Scheduler

Partial Friend Class CommandRow
    Implements IDisposable


    Public Shared Iterator Function GetTypes(ByVal selectionType As Interfaces.Cad.SelectionTypes) As IEnumerable(Of Type)
        ' Being an iterator, this resolution runs on first enumeration rather than when GetTypes
        ' is called.
        If _types Is Nothing Then
            ResolveCommandTypes()
        End If
        For Each cmd As Type In _types
            ' True means attributes inherited from base types are matched too.
            Dim attributes As Object() = cmd.GetCustomAttributes(GetType(Interfaces.Cad.SelectionTypeAttribute), True)
            For Each t As Interfaces.Cad.SelectionTypeAttribute In attributes
                ' A bitwise And keeps the shared flags: attribute 3 against request 2 gives 2, so
                ' the type is yielded. A type with several matching attributes is yielded once per
                ' match.
                If (t.SelectionType And selectionType) > 0 Then
                    Yield cmd
                End If
            Next
        Next
    End Function

End Class
