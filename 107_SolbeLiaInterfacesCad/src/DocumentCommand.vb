Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text

''' <summary>
'''  Defines prefix parameters of <see cref="DocumentCommand"/>.
''' </summary> 
<DataContract>
Public MustInherit Class DocumentPrefixCommand
    Inherits ModelingCommand

    Private _prefix As String
    ''' <summary>
    ''' Gets or sets prefix added to the document file name.
    ''' </summary>
    <DataMember> <CommandArgument(True)> <Category("Behavior")> <DisplayName("File name prefix")>
    <Description("Prefix to add to filename.")>
    Public Property FileNamePrefix() As String
        Get
            Return _prefix
        End Get
        Set(value As String)
            _prefix = value
        End Set
    End Property

    Private _suffix As String
    ''' <summary>
    ''' Gets or sets suffix added to the document file name.
    ''' </summary>
    <DataMember> <CommandArgument(True)> <Category("Behavior")> <DisplayName("File name suffix")>
    <Description("Suffix to add to filename.")>
    Public Property FileNameSuffix As String
        Get
            Return _suffix
        End Get
        Set(value As String)
            _suffix = value
        End Set
    End Property

    Private _directoryName As String
    ''' <summary>
    ''' Gets or sets directory.
    ''' </summary>
    <DataMember> <CommandArgument(True)> <Category("Behavior")> <DisplayName("Directory Name")>
    <Description("Directory name to add to filename.")>
    Public Property DirectoryName As String
        Get
            Return _directoryName
        End Get
        Set(value As String)
            _directoryName = value
        End Set
    End Property

    ''' <summary>
    '''  Gets effective component name based on specified original component name and prefix and suffix defined for the command.
    ''' </summary>
    Protected Function GetEffectiveComponentName(componentName As String) As String
        ' Only the last dash splits the name: "Left-Bracket-2" with prefix "N_" and suffix
        ' "_v" gives "N_Left-Bracket_v-2". A null componentName throws here.
        Dim fileNameBuilder As New StringBuilder
        Dim suffixIndex As Integer = componentName.LastIndexOf(CChar("-"))
        If suffixIndex < 0 Then

            ' Path.GetFileName drops any folder, DirectoryName included, so the result is a
            ' bare name; a rooted name comes back without prefix or suffix.
            fileNameBuilder.Append(Path.GetFileName(GetEffectiveFileName(componentName)))
        Else
            Dim fullFileName As String = componentName.Substring(0, suffixIndex)
            fileNameBuilder.Append(Path.GetFileName(GetEffectiveFileName(fullFileName)))
            ' The part from the dash on, dash included, is appended unchanged.
            Dim instancePrefix As String = componentName.Substring(suffixIndex)
            fileNameBuilder.Append(instancePrefix)
        End If

        Return fileNameBuilder.ToString()
    End Function

    ''' <summary>
    '''   Gets effective file name based on specified original file name and prefix and suffix defined for the command.
    ''' </summary>
    Protected Function GetEffectiveFileName(fileName As String) As String
        ' Rooted paths are returned as given; prefix, suffix and DirectoryName apply only to
        ' relative names.
        If Path.IsPathRooted(fileName) Then
            Return fileName
        End If
        Dim pathSegments As New List(Of String)
        If Not String.IsNullOrEmpty(DirectoryName) Then
            pathSegments.Add(DirectoryName)
        End If
        ' Path.Combine skips empty segments, so a name without a folder adds nothing here.
        ' Example: DirectoryName "out", prefix "N_", suffix "_v" and "parts\a.ipt" give
        ' "out\parts\N_a_v.ipt".
        pathSegments.Add(Path.GetDirectoryName(fileName))

        Dim fileNameBuilder As New StringBuilder
        If Not String.IsNullOrEmpty(Me.FileNamePrefix) Then
            fileNameBuilder.Append(Me.FileNamePrefix)
        End If
        fileNameBuilder.Append(Path.GetFileNameWithoutExtension(fileName))

        If Not String.IsNullOrEmpty(Me.FileNameSuffix) Then
            fileNameBuilder.Append(Me.FileNameSuffix)
        End If

        ' Only the last extension is kept apart, so "a.b.ipt" becomes prefix, "a.b", suffix,
        ' ".ipt".
        fileNameBuilder.Append(Path.GetExtension(fileName))
        pathSegments.Add(fileNameBuilder.ToString())

        Return Path.Combine(pathSegments.ToArray())
    End Function

    ''' <summary>
    ''' Performs all relative path operations that contain a period in path is converted to 
    ''' absolute path. For example, a path such as C:\Temp\..\Temp2 will be converted to C:\Temp2.
    ''' </summary>
    ''' <param name="path">Given path.</param>
    Public Shared Function ToAbsolutePath(path As String) As String
        Try
            ' Only DirectorySeparatorChar splits the path; the alternate separator stays
            ' inside a segment.
            Dim segments() As String = path.Split({IO.Path.DirectorySeparatorChar})

            If segments.Count > 0 Then
                ' A leading separator leaves an empty first segment, which is replaced by the
                ' separator so the result stays rooted.
                If String.IsNullOrEmpty(segments.First()) Then
                    segments(0) = IO.Path.DirectorySeparatorChar
                ElseIf segments.First().Contains(IO.Path.VolumeSeparatorChar) Then
                    ' A drive segment such as "C:" gets a separator, because Path.Combine
                    ' would otherwise join it as "C:Temp2".
                    segments(0) &= IO.Path.DirectorySeparatorChar
                End If
            End If
            Dim usedSegments As New Stack(Of String)
            For Each segment In segments
                If segment = "." Then
                    Continue For
                ElseIf segment = ".." Then
                    ' ".." with nothing left to remove makes Pop throw
                    ' InvalidOperationException, which is rewrapped below.
                    usedSegments.Pop()
                Else
                    usedSegments.Push(segment)
                End If
            Next

            ' A stack enumerates newest first, so Reverse restores path order; empty segments
            ' from doubled or trailing separators are dropped by Combine.
            Return IO.Path.Combine(usedSegments.Reverse().ToArray())
        Catch ex As InvalidOperationException
            Throw New InvalidOperationException("Converting path to absolute form failed.", ex)
        End Try
    End Function
End Class

''' <summary>
'''  Represents a command which trereats either a file or document specified by file handle or file name. 
''' </summary>
<DataContract>
Public MustInherit Class DocumentCommand
    Inherits DocumentPrefixCommand

    ''' <summary>
    '''  Creates new instance of the <see cref="DocumentCommand" /> class. 
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    '''  Creates new instance of the <see cref="DocumentCommand" /> class with specified file name.
    ''' </summary>
    ''' <param name="fileName">Name of the file</param>
    Protected Sub New(fileName As String)
        _fileName = fileName
    End Sub

    Private _fileName As String
    ''' <summary>
    ''' Gets or sets name of the file or document treated by the command.
    ''' </summary>
    <DataMember, CommandArgument(), Category("Behavior"), DisplayName("File name")>
    <Description("File name of the document."), ObjectName(True)>
    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
        End Set
    End Property

    Private _plmId As String
    ''' <summary>
    ''' Gets or sets Id of the file or document treated by the command.
    ''' </summary>
    <DataMember, CommandArgument(), Category("Behavior"), DisplayName("PLM Id")>
    <Description("PLM Id of the document."), Value(True)>
    Public Property PlmId() As String
        Get
            Return _plmId
        End Get
        Set(value As String)
            _plmId = value
        End Set
    End Property


    <Category("Behavior"), DisplayName("Effective filename")>
    <Description("Actual filename used for the document.")>
    Public ReadOnly Property EffectiveFileName() As String
        Get
            ' The guard keeps null and empty names away from the Path calls in
            ' GetEffectiveFileName.
            If String.IsNullOrEmpty(_fileName) Then
                Return String.Empty
            End If
            Return GetEffectiveFileName(_fileName)
        End Get
    End Property

    ''' <summary>
    ''' ObjectName is the raw FileName, not the effective one, while Value is the PLM Id.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.FileName
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return PlmId
        End Get
    End Property

End Class
