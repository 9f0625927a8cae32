''' <summary>
''' One row of a drawing revision table.
''' </summary>
Public Class RevisionInfo
    Public Property Name As String
    Public Property Description As String
    Public Property UserName As String
    Public Property DateCreated As String
End Class
