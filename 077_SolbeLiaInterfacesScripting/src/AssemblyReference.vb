' Identifies an assembly to reference by display name and file path, taken either from a loaded
' assembly or from strings. The string constructor resolves a bare file name against a default
' folder, which falls back to the folder holding this class's own assembly. ToString shows the
' full name, or the location when no name is set.
Imports System
Imports System.IO

Public Class AssemblyReference

    Private _fullName As String

    Private _location As String

    Public Sub New(ByVal assembly As System.Reflection.Assembly)
        FullName = assembly.FullName
        Location = assembly.Location
    End Sub

    Public Sub New(ByVal fullName As String, ByVal location As String, ByVal defaultLocation As String)
        Me.FullName = fullName
        If String.IsNullOrEmpty(defaultLocation) Then
            Dim ownLocation As String = Me.GetType().Assembly.Location
            If String.IsNullOrEmpty(ownLocation) Then
                defaultLocation = ownLocation
            Else
                defaultLocation = Path.GetDirectoryName(ownLocation)
            End If
        End If
        If Not defaultLocation.EndsWith(Path.DirectorySeparatorChar, StringComparison.Ordinal) Then defaultLocation += Path.DirectorySeparatorChar
        ' Only a name with no folder part is prefixed: with default "lib", "Foo.dll" becomes
        ' "lib\Foo.dll" on Windows, while "x\Foo.dll" stays as given.
        If Not String.IsNullOrEmpty(location) AndAlso String.IsNullOrEmpty(Path.GetDirectoryName(location)) Then
            location = defaultLocation + location
        End If
        Me.Location = location
    End Sub

    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(FullName) Then
            Return Location
        Else
            Return FullName
        End If
    End Function

    Public Property FullName() As String
        Get
            Return _fullName
        End Get
        Set
            _fullName = value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return _location
        End Get
        Set
            _location = value
        End Set
    End Property

End Class
