' Command whose value is parsed into a Dictionary(Of String, String), which is held in TypedValue.
Namespace Better

  Public Class DictionaryCommand
    Inherits Command

    Private ReadOnly _keyValueSeparator As Char

    Private ReadOnly _itemSeparator As Char

    Public Sub New(ByVal abbreviation As String, ByVal keyValueSeparator As Char, ByVal itemSeparator As Char)
      Me.Abbreviation = abbreviation
      _keyValueSeparator = keyValueSeparator
      _itemSeparator = itemSeparator
    End Sub

    ''' <summary>
    ''' Built with ':' and ',', the value "a:1,b,:x" gives a mapped to 1 and b mapped to an empty
    ''' string, while the empty key is skipped. Text after a second key/value separator is dropped,
    ''' and a repeated key throws ArgumentException. An empty value gives an empty dictionary.
    ''' </summary>
    Protected Overrides Sub OnValueChanged()
      MyBase.OnValueChanged()
      Dim dict As New Dictionary(Of String, String)
      If Not String.IsNullOrEmpty(Value) Then
        For Each pair As String In Value.Split({_itemSeparator})
          Dim parts = pair.Split({_keyValueSeparator})
          Dim key = parts(0)
          Dim itemValue = If(parts.Length > 1, parts(1), String.Empty)
          If Not String.IsNullOrEmpty(key) Then
            dict.Add(key, itemValue)
          End If
        Next
      End If
      TypedValue = dict
    End Sub
  End Class

End Namespace
