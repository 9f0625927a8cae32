''' <summary>
''' One key/value entry of a DictionaryList, written by both the binary and XML paths.
''' </summary>
<Serializable>
Public Class DictionaryListKeyValue

    Public Property Key As String
    Public Property Value As String

End Class
