' Base for text-file commands that take a path. Path is reported as Value. EffectivePath roots a
' relative path at the source root directory and passes the result to
' DocumentPrefixCommand.ToAbsolutePath.
Imports System.IO
Imports System.Runtime.Serialization

<System.Runtime.Serialization.DataContract()>
Public MustInherit Class TextFilePathCommand
    Inherits TextFileCommand

#Region "Properties"

    <DataMember>
    <CommandArgument(False)>
    <Value(False)>
    Public Property Path As String

    Public ReadOnly Property EffectivePath As String
        Get
            Dim l As New List(Of String) From {Path}
            ' A relative path gets the SourceInfo root directory name put in front. For example,
            ' "out\a.txt" under "C:\Jobs" joins to "C:\Jobs\out\a.txt" with the Windows separator.
            ' A rooted path is passed on alone.
            If Not Io.Path.IsPathRooted(Path) Then l.Insert(0, SourceInfo.RootDirectoryName)
            Return DocumentPrefixCommand.ToAbsolutePath(String.Join(Io.Path.DirectorySeparatorChar, l))
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the file handle when executing the command.
    ''' </summary>
    Public Overridable Property FileHandle As TextFileHandle

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property Value As Object
        Get
            Return Path
        End Get
    End Property

#End Region

End Class
