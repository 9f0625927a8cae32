' Loads and saves AddinSettings as XML through XmlSerializer, one whole object per file.
Imports System.Xml.Serialization
Imports System.IO

Public Class SettingManager

    Public Shared Function LoadSettings(ByVal file As String) As AddinSettings
        ' A missing file raises ApplicationException naming the path, instead of a serializer or
        ' IO error.
        If Not IO.File.Exists(file) Then
            Throw New ApplicationException(String.Format("Could not find setting file: {0}", file))
        End If
        Dim deserializer = New XmlSerializer(GetType(AddinSettings))
        Dim settings As AddinSettings
        Using reader = New StreamReader(file)
            settings = DirectCast(deserializer.Deserialize(reader), AddinSettings)
        End Using
        Return settings
    End Function

    Public Shared Sub SaveSettings(ByVal s As AddinSettings, ByVal file As String)
        Dim serializer = New XmlSerializer(GetType(AddinSettings))
        ' StreamWriter creates the file or overwrites any existing content.
        Using writer = New StreamWriter(file)
            serializer.Serialize(writer, s)
            writer.Close()
        End Using
    End Sub

End Class
