' Maps profile files to per-user cache database paths and carries cache files across profile loads
' and saves, alongside DataRow, a row of named string fields whose equality rests on one display
' column. DataCacheSource builds each cache path from SHA-1 hex digests of the profile's directory
' and file name under a base directory, and remembers each path per profile path. The host calls
' LoadPreNotify and LoadPostNotify around a load, and SavePreNotify and SavePostNotify around a
' save. SavePostNotify copies a recorded temporary file, or a cache file recorded under another
' path, into the current cache file. Dispose deletes the temporary files that remain.
Imports SolbeLia.Library.Settings
Imports System.Security.Cryptography
Imports System.Text
Imports SolbeLia.Library.Application
Imports System.Diagnostics

Namespace SolbeLia.ObveVik
Public Class DataRow
    ''' <summary>
    ''' Key of the field that decides equality; it is set once in the constructor.
    ''' </summary>
    Private _displayColumnRef As String

    Sub New(displayColumnRef As String)
        _displayColumnRef = displayColumnRef
    End Sub
    Private _id As Integer
    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property
    Private _fields As New Dictionary(Of String, String)
    Public ReadOnly Property Fields As Dictionary(Of String, String)
        Get
            Return _fields
        End Get
    End Property
    ''' <summary>
    ''' True when there are no fields or every value is Nothing or empty, e.g. {a="", b=Nothing}
    ''' gives True.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            For Each f In _fields
                If Not String.IsNullOrEmpty(f.Value) Then Return False
            Next
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Fields a=1 and b=2 give "a=1,b=2," with a trailing comma, in dictionary enumeration order.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        For Each kvp In _fields
            sb.Append(kvp.Key)
            sb.Append("="c)
            sb.Append(kvp.Value)
            sb.Append(",")
        Next
        Return sb.ToString
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim row = TryCast(obj, DataRow)
        If row Is Nothing Then Return False

        ' Both rows are looked up with this row's display key, and a missing key on either side
        ' makes them unequal. Values are compared culture-aware with the invariant culture, so two
        ' Nothing values count as equal.
        If Not row.Fields.ContainsKey(_displayColumnRef) Or Not Me.Fields.ContainsKey(_displayColumnRef) Then Return False

        Dim s1 = Me.Fields(_displayColumnRef)
        Dim s2 = row.Fields(_displayColumnRef)
        Return String.Equals(s1, s2, StringComparison.InvariantCulture)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Equals compares only the display column. When the display column exists its value's hash
        ' replaces the id hash, so rows that are equal also hash equally.
        Dim key = _id.GetHashCode 'Initialize with the primary key

        'Then update with the display column value (if there is one)
        If _fields.ContainsKey(_displayColumnRef) Then key = If(_fields(_displayColumnRef) Is Nothing, 0, _fields(_displayColumnRef).GetHashCode)

        Return key
    End Function
End Class

Public MustInherit Class DataCacheSource
    Implements IDisposable

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Shared by every instance, so temporary names in one process do not repeat across sources.
    ''' </summary>
    Private Shared _nextTempId As Integer = 0

    Private _overridenBaseDirectory As String

    ''' <summary>
    ''' if set the directory passed to our createFile methods will be 
    ''' used as the base directory for the rest of this class
    ''' </summary>
    ''' <returns></returns>
    Public Property OverrideBaseDirectory As String
        Get
            Return _overridenBaseDirectory
        End Get
        Set(value As String)
            _overridenBaseDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' Both maps are keyed by profile full path: _tempFiles maps a path to its temporary database,
    ''' and _cacheFiles caches the results of GetCacheFileName.
    ''' </summary>
    Private _tempFiles As New Dictionary(Of String, String)
    Private _cacheFiles As New Dictionary(Of String, String)

    ''' <summary>
    ''' Nothing until the getter computes it once.
    ''' </summary>
    Private _baseDirectoryName As String = Nothing

    ''' <summary>
    ''' A non-empty override always wins; otherwise the folder is computed once, as the
    ''' ApplicationData folder plus fixed subfolders ending in Cache.
    ''' </summary>
    Public Overridable ReadOnly Property BaseDirectoryName As String
        Get
            ' If an override is set see if we should use it
            If Not String.IsNullOrEmpty(_overridenBaseDirectory) Then
                Return _overridenBaseDirectory
            End If

            ' Normal code
            If _baseDirectoryName Is Nothing Then
                Dim appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

                Dim currentProcess = Process.GetCurrentProcess()
                Dim name = currentProcess.ProcessName
                Dim otherProcess = Process.GetProcessesByName(currentProcess.ProcessName)

                _baseDirectoryName = String.Format("{0}\{1}\{2}\Cache", appData, "SolbeLia", "ObveVik 6")
            End If
            Return _baseDirectoryName

        End Get
    End Property
    ''' <summary>
    ''' Indexer giving the folder of a profile's cache file; through GetCacheFileName it also
    ''' records the path and creates that folder.
    ''' </summary>
    Default Public Overridable ReadOnly Property CacheDirectoryName(profile As Profile) As String
        Get
            Return IO.Path.GetDirectoryName(GetCacheFileName(profile.FullPath))
        End Get
    End Property
    ''' <summary>
    ''' The third call returns "&lt;base&gt;\Temporary\temp3.db"; the Temporary folder is not
    ''' created here.
    ''' </summary>
    Private Function GetTempFileName() As String
        DataCacheSource._nextTempId += 1

        Return String.Format("{0}\Temporary\temp{1}.db", BaseDirectoryName, DataCacheSource._nextTempId)
    End Function

    ''' <summary>
    ''' Nothing is hashed as an empty string. The UTF-16LE bytes give a 20-byte digest, written as
    ''' 40 lowercase hex characters.
    ''' </summary>
    Public Function CreateHash(ByVal input As String) As String
        If input Is Nothing Then input = String.Empty

        Dim inputBytes = Encoding.Unicode.GetBytes(input)
        Dim sha1 As New SHA1Managed
        Dim hashBytes As Byte() = sha1.ComputeHash(inputBytes)

        'Convert the byte array to hexadecimal string
        Dim sb As New StringBuilder
        For Each hashByte In hashBytes
            sb.AppendFormat("{0:x2}", hashByte)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The first call for a path generates, records and returns its name and makes sure its folder
    ''' exists. Later calls return the recorded name, even if the base directory has changed since.
    ''' </summary>
    Public Function GetCacheFileName(profileFileName As String) As String
        If _cacheFiles.ContainsKey(profileFileName) Then Return _cacheFiles(profileFileName)

        Dim fileName = GenerateCacheFileName(profileFileName)
        _cacheFiles.Add(profileFileName, fileName)
        Dim dirInfo As New IO.DirectoryInfo(IO.Path.GetDirectoryName(fileName))
        If Not dirInfo.Exists Then dirInfo.Create()
        Return fileName
    End Function
    ''' <summary>
    ''' "C:\P\a.xml" gives "&lt;base&gt;\sha1hex("C:\P")\sha1hex("a.xml").db", so profiles in one
    ''' folder share a subfolder.
    ''' </summary>
    Protected Overridable Function GenerateCacheFileName(profileFileName As String) As String
        Dim fileName = CreateHash(IO.Path.GetFileName(profileFileName))
        Dim dirName = CreateHash(IO.Path.GetDirectoryName(profileFileName))

        Dim result = String.Format("{0}\{1}\{2}.db", BaseDirectoryName, dirName, fileName)
        Dim dirInfo As New IO.DirectoryInfo(IO.Path.GetDirectoryName(result))
        If Not dirInfo.Exists Then dirInfo.Create()

        Return result
    End Function

    ''' <summary>
    ''' Makes sure the base folder exists and discards any temporary file recorded for this profile
    ''' before it loads again.
    ''' </summary>
    Public Overridable Sub LoadPreNotify(profile As Profile)
        If Not IO.Directory.Exists(BaseDirectoryName) Then IO.Directory.CreateDirectory(BaseDirectoryName)

        If _tempFiles.ContainsKey(profile.FullPath) Then
            IO.File.Delete(_tempFiles(profile.FullPath))
            _tempFiles.Remove(profile.FullPath)
        End If
    End Sub

    Public Overridable Sub SavePreNotify(profile As Profile)
    End Sub
    ''' <summary>
    ''' First moves a recorded temporary database into the cache file: it copies with overwrite,
    ''' deletes the temporary file and forgets the entry even if the file was gone.
    ''' </summary>
    Public Overridable Sub SavePostNotify(profile As Profile)
        If _tempFiles.ContainsKey(profile.FullPath) Then
            Dim tempFile = _tempFiles(profile.FullPath)
            If IO.File.Exists(tempFile) Then
                Dim targetFile = GetCacheFileName(profile.FullPath)
                IO.File.Copy(tempFile, targetFile, True)
                IO.File.Delete(tempFile)
            End If
            _tempFiles.Remove(profile.FullPath)
        End If

        ' The entry is dropped and the name generated again. If the base directory or the
        ' generation rule now gives another path, the old cache file is copied there; the old file
        ' is kept.
        If _cacheFiles.ContainsKey(profile.FullPath) Then
            Dim oldCacheFile = _cacheFiles(profile.FullPath)
            _cacheFiles.Remove(profile.FullPath)
            Dim targetFile = GetCacheFileName(profile.FullPath)
            If oldCacheFile <> targetFile Then
                If IO.File.Exists(oldCacheFile) Then
                    IO.File.Copy(oldCacheFile, targetFile, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only profiles that have been saved are recorded. The indexer overwrites any existing entry,
    ''' where Add in GetCacheFileName would throw on a duplicate key.
    ''' </summary>
    Public Overridable Sub LoadPostNotify(profile As Profile)
        If Not profile.DocumentIsNewAndHasNotYetBeenSaved Then
            'Legacy Cache Code
            _cacheFiles(profile.FullPath) = GenerateCacheFileName(profile.FullPath)
        End If
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                For Each temp In _tempFiles
                    If IO.File.Exists(temp.Value) Then IO.File.Delete(temp.Value)

                Next
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
End Namespace
