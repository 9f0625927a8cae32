Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' A base class that provides the basic information
''' for a versioned COM ProgId.
''' </summary>
Public MustInherit Class ComObjectRevision
    Implements Interfaces.Application.IComObjectRevision

    ' fields
    Private ReadOnly _baseClassId As String

    Private ReadOnly _revision As Integer

    Private _guid As Guid

    Private _registryKeyName As String

    Private _progId As String

    Private _exists As Boolean

    Private _isDefault As Boolean

    ' constructors
    Protected Sub New(baseClassId As String, revision As Integer)

        ' The ProgId is built from baseClassId and revision, so both are checked first;
        ' revision must be 1 or more.
        If String.IsNullOrEmpty(baseClassId) Then

            Throw New ArgumentException("baseClassId is null or empty.")

        End If

        If revision <= 0 Then

            Throw New ArgumentException("Revision is less than or equal to zero.")

        End If

        Me._baseClassId = baseClassId
        Me._revision = revision

        ' Registry state is read once here; Guid, Exists and IsDefault are not refreshed if
        ' the registration changes later.
        Me.Initialize()

    End Sub

    ' properties
    ''' <summary>
    ''' The base class of this COM object.
    ''' </summary>
    Public ReadOnly Property BaseClassId As String
        Get
            Return Me._baseClassId
        End Get
    End Property

    ''' <summary>
    ''' The revision of the COM object.
    ''' </summary>
    Public ReadOnly Property Revision As Integer Implements Interfaces.Application.IComObjectRevision.Revision
        Get
            Return Me._revision
        End Get
    End Property

    ''' <summary>
    ''' The native ID of the COM object.
    ''' </summary>
    Public ReadOnly Property [Guid] As Guid Implements Interfaces.Application.IComObjectRevision.Guid
        Get
            Return Me._guid
        End Get
    End Property

    ''' <summary>
    ''' The full name of the associated registry key.
    ''' </summary>
    Public ReadOnly Property RegistryKeyName As String Implements Interfaces.Application.IComObjectRevision.RegistryKeyName
        Get
            Return Me._registryKeyName
        End Get
    End Property

    ''' <summary>
    ''' The unique programmatic identity of the COM object.
    ''' </summary>
    Public ReadOnly Property ProgId As String Implements Interfaces.Application.IComObjectRevision.ProgId
        Get
            Return Me._progId
        End Get
    End Property

    ''' <summary>
    ''' Returns a boolean indicating
    ''' if the COM object with this revision 
    ''' is registered on the system.
    ''' </summary>
    ''' <remarks>
    ''' A revision that is not registered on the
    ''' system is usually deleted by Windows.
    ''' </remarks>
    Public ReadOnly Property Exists As Boolean Implements Interfaces.Application.IComObjectRevision.Exists
        Get
            Return Me._exists
        End Get
    End Property

    ''' <summary>
    ''' Returns a boolean indicating whether
    ''' the associated CLSID key in the
    ''' ClassesRoot is referring this revision.
    ''' </summary>
    ''' <remarks>
    ''' When multiple revisions are installed and
    ''' CLSID is referring this revision then this COM
    ''' object is used by all programs that create instances 
    ''' by its generic programmatic identity. This includes 
    ''' most programs and macros.
    ''' </remarks>
    Public ReadOnly Property IsDefault As Boolean Implements Interfaces.Application.IComObjectRevision.IsDefault
        Get
            Return Me._isDefault
        End Get
    End Property

    ' properties
    ''' <summary>
    ''' A descriptive name of the COM object.
    ''' </summary>
    Public MustOverride ReadOnly Property Name As String Implements Interfaces.Application.IComObjectRevision.Name

    ' methods
    Private Sub Initialize()

        ' For example, base "Foo.Bar" with revision 3 gives ProgId "Foo.Bar.3" and registry
        ' key "Foo.Bar.3\CLSID".
        Me._progId = $"{Me._baseClassId}.{Me._revision}"

        Me._registryKeyName = $"{Me._progId}\CLSID"

        Dim key As RegistryKey = Registry.ClassesRoot.OpenSubKey(Me._registryKeyName, False)

        ' Without the ProgId's CLSID key the revision is not registered and Guid keeps its
        ' default value.
        If key Is Nothing Then

            Me._exists = False

        Else

            ' The key's default value holds the class id as text; a missing or malformed value
            ' throws here, and so from the constructor.
            Me._guid = New Guid(CType(key.GetValue(String.Empty), String))

            key.Close()

            ' Guid.ToString() gives no braces, so the tripled braces add literal ones to match
            ' the CLSID key name.
            Dim guidKeyName As String = $"SOFTWARE\Classes\CLSID\{{{Me._guid}}}\LocalServer32"

            key = Registry.LocalMachine.OpenSubKey(guidKeyName, False)

            If key Is Nothing Then

                Me._exists = False

            Else

                ' The revision counts as registered only if LocalServer32 names a file that
                ' exists on disk.
                If File.Exists(GetServerPath(CType(key.GetValue(String.Empty), String))) Then

                    Me._exists = True

                Else

                    Me._exists = False

                End If

                key.Close()

            End If

        End If

        ' The CLSID of the version-independent ProgId decides which revision callers get when
        ' they use the base name.
        Dim baseClassRegistryKeyName As String = $"{Me._baseClassId}\CLSID"

        key = Registry.ClassesRoot.OpenSubKey(baseClassRegistryKeyName, False)

        If key Is Nothing Then

            Me._isDefault = False

        Else

            Dim defaultGuid As Guid = New Guid(CType(key.GetValue(String.Empty), String))

            key.Close()

            If Object.Equals(defaultGuid, Me.Guid) Then

                Me._isDefault = True

            Else

                Me._isDefault = False

            End If

        End If

    End Sub

    ' Returns the executable path from a LocalServer32 command line, without quotes or arguments.
    Private Shared Function GetServerPath(commandLine As String) As String

        If commandLine Is Nothing Then Return Nothing

        Dim value As String = commandLine.Trim()

        If value.StartsWith("""") Then

            Dim endIndex As Integer = value.IndexOf(""""c, 1)

            If endIndex > 0 Then Return value.Substring(1, endIndex - 1)

            Return value.Substring(1)

        End If

        If File.Exists(value) Then Return value

        Dim spaceIndex As Integer = value.IndexOf(" "c)

        While spaceIndex > 0

            Dim candidate As String = value.Substring(0, spaceIndex)

            If File.Exists(candidate) Then Return candidate

            spaceIndex = value.IndexOf(" "c, spaceIndex + 1)

        End While

        Return value

    End Function

End Class
