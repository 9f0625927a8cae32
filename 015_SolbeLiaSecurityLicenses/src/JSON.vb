' Converts between objects and JSON text with DataContractJsonSerializer, so DataContract and
' DataMember attributes decide the member names. GetString serializes into a memory stream and
' reads it back as text, while GetObject parses the UTF-8 bytes of the input.
Imports System.IO
Imports System.Text
Imports System.Runtime.Serialization.Json

Public Class JSON
  Public Shared Function GetString(o As Object) As String
    Dim ret As String = String.Empty
    Using ms As New MemoryStream
      Dim serializer As New DataContractJsonSerializer(o.GetType)
      serializer.WriteObject(ms, o)
      ' Rewinding is required, because the stream sits at its end after writing and ReadToEnd
      ' would otherwise return nothing.
      ms.Position = 0
      Using sr As New StreamReader(ms)
        ret = sr.ReadToEnd()
      End Using
    End Using
    Return ret
  End Function
  Public Shared Function GetObject(Of T)(json As String) As T
    Dim ret As T = Nothing
    Using ms As New MemoryStream(Encoding.UTF8.GetBytes(json))
      Dim serializer As New DataContractJsonSerializer(GetType(T))
      ' Malformed input raises SerializationException, which the GetJSON and PostJSON callers
      ' catch.
      ret = CType(serializer.ReadObject(ms), T)
    End Using
    Return ret
  End Function
End Class
