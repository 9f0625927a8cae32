''' <summary>
''' Carries a dictionary's entries through serialization. CreateFrom copies them in enumeration
''' order, and AsDictionary rebuilds a dictionary, throwing on duplicate or Nothing keys.
''' </summary>
<Serializable>
Public Class DictionaryList
    Inherits List(Of DictionaryListKeyValue)


    Public Shared Function CreateFrom(dictionary As Dictionary(Of String, String)) As DictionaryList
        Dim list As New DictionaryList
        For Each kvp As KeyValuePair(Of String, String) In dictionary
            list.Add(New DictionaryListKeyValue With {.Key = kvp.Key, .Value = kvp.Value})
        Next
        Return list
    End Function

    Public Function AsDictionary() As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)
        For Each kv As DictionaryListKeyValue In Me
            dict.Add(kv.Key, kv.Value)
        Next
        Return dict
    End Function

End Class
