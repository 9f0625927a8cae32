' Turns a string-to-string dictionary into a Base64 string and back, in binary form via
' BinaryFormatter or as XML via XmlSerializer. Both paths copy the dictionary into a
' DictionaryList first and rebuild it with AsDictionary. Output from Serialize must be read by
' Deserialize, and output from SerializeXml by DeserializeXml, because the two formats cannot be
' mixed.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

Public Class DictionaryHelper

    ' These functions serialize and deserialize a Dictionary to a string
    ' in the form of a list of key/value pairs.
    Public Shared Function Serialize(dict As Dictionary(Of String, String)) As String
        Dim result As String = String.Empty
        Dim list As DictionaryList = DictionaryList.CreateFrom(dict)
        Dim bf As New BinaryFormatter

        Using ms As New MemoryStream
            bf.Serialize(ms, list)
            ' Base64 turns the binary stream into text that fits a string field.
            result = Convert.ToBase64String(ms.ToArray)
            ms.Close()
        End Using
        Return result
    End Function

    Public Shared Function Deserialize(value As String) As Dictionary(Of String, String)
        Dim dict As Dictionary(Of String, String) = Nothing
        Dim bf As New BinaryFormatter
        bf.Binder = New DictionaryListBinder
        ' Invalid Base64 throws FormatException before any deserialization starts.
        Dim bytes As Byte() = Convert.FromBase64String(value)
        Using ms As New MemoryStream(bytes)
            ' If the root object is not a DictionaryList, TryCast yields Nothing and the
            ' AsDictionary call throws NullReferenceException. Duplicate keys in the stored list
            ' make AsDictionary throw ArgumentException.
            dict = TryCast(bf.Deserialize(ms), DictionaryList).AsDictionary
            ms.Close()
        End Using
        Return dict
    End Function

    Public Shared Function SerializeXml(dict As Dictionary(Of String, String)) As String
        Dim result As String = String.Empty
        Dim list As DictionaryList = DictionaryList.CreateFrom(dict)
        Dim ser As New XmlSerializer(GetType(DictionaryList))
        Using ms As New MemoryStream
            ser.Serialize(ms, list)
            result = Convert.ToBase64String(ms.ToArray)
            ms.Close()
        End Using
        Return result
    End Function

    Public Shared Function DeserializeXml(value As String) As Dictionary(Of String, String)
        ' This empty dictionary is always replaced by the deserialized one.
        Dim dict As New Dictionary(Of String, String)
        ' XmlSerializer builds only the declared DictionaryList shape, so no binder is attached
        ' here.
        Dim ser As New XmlSerializer(GetType(DictionaryList))
        Dim bytes As Byte() = Convert.FromBase64String(value)
        Using ms As New MemoryStream(bytes)
            dict = TryCast(ser.Deserialize(ms), DictionaryList).AsDictionary
            ms.Close()
        End Using

        Return dict
    End Function

    ' Only the types of a serialized DictionaryList may be deserialized.
    Private Class DictionaryListBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Only typeName is compared and assemblyName is ignored. The array type is listed because
        ''' the List base class keeps its items in an array that is serialized with it. Any other
        ''' name throws SerializationException and aborts Deserialize.
        ''' </summary>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            If typeName = GetType(DictionaryList).FullName Then Return GetType(DictionaryList)
            If typeName = GetType(DictionaryListKeyValue).FullName Then Return GetType(DictionaryListKeyValue)
            If typeName = GetType(DictionaryListKeyValue()).FullName Then Return GetType(DictionaryListKeyValue())
            Throw New SerializationException("Unexpected type: " & typeName)
        End Function
    End Class

End Class
