Imports System.Collections.ObjectModel

''' <summary>
''' Represents a collection of <see cref="Query">Querys</see>.
''' </summary>
''' <remarks></remarks>
Public Class QueryCollection
    Inherits ObservableCollection(Of Query)

    ''' <summary>
    ''' Gets the <see cref="Query"/> with the specific name.
    ''' </summary>
    ''' <param name="index">The name of the <see cref="Query"/> to find.</param>
    ''' <returns>The <see cref="Query"/> with the specified name, or Nothing if not found.</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal index As String) As Query
        Get
            ' Name matching is case-sensitive. If several queries share a name, the first one
            ' wins; if none match, Nothing is returned.
            Dim matches = From q As Query In Me.Items Where q.Name.Equals(index) Select q
            If matches.Count > 0 Then
                Return matches(0)
            End If
            Return Nothing
        End Get
    End Property
End Class
