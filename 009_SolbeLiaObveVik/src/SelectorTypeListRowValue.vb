' A simple pair linking a column id to its string value.
Namespace SolbeLia.ObveVik
    Public Class SelectorTypeListRowValue

        Public Property ColumnRef As String

        Public Property Value As String

    End Class
End Namespace
