''' <summary>
''' A read-only list of path strings returned by search rules as candidates.
''' </summary>
Public Class ReadOnlyDocumentCollection
    Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of String)

    Public Sub New()
        'Set an empty list as the referring documents list.
        MyBase.New(New List(Of String))
    End Sub

    Public Sub New(ByVal list As ICollection(Of String))
        MyBase.New(list)
    End Sub
End Class
