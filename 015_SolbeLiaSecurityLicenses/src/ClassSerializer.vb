' Stores and loads one object per type as XML with XmlSerializer, naming the file after the type.
' For example, an ActivationControllerSettings object goes to ActivationControllerSettings.xml in
' the given directory.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class ClassSerializer

    Public Shared Function Deserialize(Of T As New)(dirPath As String,
                                                     Optional Instantiate As Boolean = True) As T
        Dim di As New DirectoryInfo(dirPath)
        ' Looks only in the top level of dirPath for that exact file name. When the file is
        ' absent, Instantiate decides between returning a new T and returning Nothing.
        Dim file = (From f In di.GetFiles(GetType(T).Name & ".xml") Select f).FirstOrDefault
        If file IsNot Nothing Then
            Return LoadFile(Of T)(file.FullName)
        End If
        If Instantiate Then
            Return Activator.CreateInstance(Of T)()
        End If
        Return Nothing

    End Function


    Public Shared Sub Serialize(Of T)(s As T, dirPath As String)
        SaveFile(Of T)(s, String.Format("{0}{1}{2}", dirPath, Path.DirectorySeparatorChar, GetType(T).Name & ".xml"))
    End Sub

    Private Shared Function LoadFile(Of T)(filePath As String) As T
        Dim s As T
        If Not File.Exists(filePath) Then Throw New ApplicationException($"Could not find setting file: {filePath}")
        Dim x As New XmlSerializer(GetType(T))
        Using r As StreamReader = New StreamReader(filePath)
            s = x.Deserialize(r)
        End Using
        Return s

    End Function

    Private Shared Sub SaveFile(Of T)(s As T, file As String)
        Dim x As New XmlSerializer(GetType(T))
        ' StreamWriter creates the file or overwrites it, so each save fully replaces any earlier
        ' copy.
        Using r As StreamWriter = New StreamWriter(file)
            x.Serialize(r, s)
            r.Close()
        End Using
    End Sub


End Class
