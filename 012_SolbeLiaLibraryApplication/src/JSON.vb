' Converts objects to and from JSON text using DataContractJsonSerializer, with both directions
' sharing one settings instance. Serialization writes into a memory stream and reads it back as a
' string, while deserialization wraps the input's UTF-8 bytes in a stream.
Imports System.IO
Imports System.Runtime.Serialization.Json
Imports System.Text

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' JSON helper class
    ''' </summary>
    Public Class JSON

        ''' <summary>
        ''' Dictionaries are written and read as plain JSON objects rather than arrays of key/value
        ''' pairs.
        ''' </summary>
        Private Shared ReadOnly _settings As DataContractJsonSerializerSettings =  New DataContractJsonSerializerSettings With {.UseSimpleDictionaryFormat = True}

        ''' <summary>
        ''' Get JSON of an object
        ''' </summary>
        ''' <param name="o">Object</param>
        ''' <returns>JSON string</returns>
        Public Shared Function GetString(o As Object) As String
            Dim stringResult As String = String.Empty
            Using memoryStream As New MemoryStream()
                ' The serializer is built from o's runtime type, so a null o throws here.
                Dim serializer As New DataContractJsonSerializer(o.GetType(), _settings)
                serializer.WriteObject(memoryStream, o)
                ' Without rewinding, ReadToEnd would start at the end and return an empty string.
                memoryStream.Position = 0
                Using streamReader As New StreamReader(memoryStream)
                    stringResult = streamReader.ReadToEnd()
                End Using
            End Using
            Return stringResult
        End Function

        ''' <summary>
        ''' Get object from JSON
        ''' </summary>
        ''' <typeparam name="T">Type of object</typeparam>
        ''' <param name="json">JSON string</param>
        ''' <returns>Object</returns>
        Public Shared Function GetObject(Of T)(json As String) As T
            Dim result As T = Nothing
            Using ms = New MemoryStream(Encoding.UTF8.GetBytes(json))
                Dim js = New DataContractJsonSerializer(GetType(T), _settings)
                ' A mismatch between the JSON and T throws rather than returning Nothing.
                result = CType(js.ReadObject(ms), T)
            End Using
            Return result
        End Function

    End Class

End Namespace
