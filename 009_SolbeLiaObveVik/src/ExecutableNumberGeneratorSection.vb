' Describes an external program that a profile uses as a number generator, and turns that
' description into a generator object. The program path, argument string and working directory are
' kept as named profile properties and reached through the base class's TypedProperty and Property
' lookups. CreateElement gives a new section its XML element. CreateGenerator reads the stored
' values, checks that the program exists and resolves relative locations against the profile's
' directory. It then builds the generator and attaches the configured number format when one is
' set.
Imports SolbeLia.Library.Xml
Imports SolbeLia.NumberGenerator
Imports System.IO
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class ExecutableNumberGeneratorSection
    Inherits NumberGeneratorSectionBase

    Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Sub New()
      MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Returning False marks this section as user-added. RootSection, by contrast, returns True.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' The attribute carries a file-dialog filter in the usual "label|pattern" pairs: executables
    ''' first, then all files.
    ''' </summary>
    <IsFileInfoProperty("Executable Files (*.exe)|*.exe|All files (*.*)|*.*")>
    <PropertyCategory("GeneralProperties")>
    Public Property PathToExecutable As FileInfo
      Get
        Return Me.TypedProperty(Of FileInfo)("PathToExecutable").TypedValue
      End Get
      Set(value As FileInfo)
        Me.TypedProperty(Of FileInfo)("PathToExecutable").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Arguments As String
      Get
        Return [Property]("Arguments").Value
      End Get
      Set
        [Property]("Arguments").Value = Value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property StartInDirectory As String
      Get
        Return [Property]("StartInDirectory").Value
      End Get
      Set
        [Property]("StartInDirectory").Value = Value
      End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
      ' Each new element gets a fresh Guid string as its Id attribute, so sections created this
      ' way do not share an Id.
      Return <cw:ExecutableNumberGenerator Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    ''' <summary>
    ''' Throws InvalidOperationException when no program path is set, and FileNotFoundException when
    ''' the resolved file does not exist.
    ''' </summary>
    Public Overrides Function CreateGenerator() As NumberGeneratorBase
      Dim executableFile As FileInfo = Me.PathToExecutable
      If executableFile Is Nothing Then Throw New InvalidOperationException("Number generator executable is not defined.")
      ' A path that is not rooted is combined with the directory of the profile that owns this
      ' section.
      If Not Path.IsPathRooted(executableFile.FullName) Then
        Dim profileDirectory As String = Me.RootSection.Profile.DirectoryName
        executableFile = New FileInfo(Path.Combine(profileDirectory, executableFile.FullName))
      End If
      ' The existence check runs on the resolved location, but the message and exception report
      ' the path as stored.
      If Not executableFile.Exists Then
        Throw New IO.FileNotFoundException("Number generator executable not found: " & Me.PathToExecutable.FullName, Me.PathToExecutable.FullName)
      End If
      Dim workingDirectory As String = Me.StartInDirectory
      ' The working directory is resolved the same way, so a relative StartInDirectory is read
      ' from the profile's directory.
      If Not Path.IsPathRooted(workingDirectory) Then
        workingDirectory = Path.Combine(Me.RootSection.Profile.DirectoryName, workingDirectory)
      End If

      Dim generator = New ExecutableNumberGenerator(Me.PathToExecutable.FullName, Me.Arguments, workingDirectory)
      ' The number format is optional; when none is configured, the generator's NumberFormat is
      ' left unset.
      If Me.NumberFormat IsNot Nothing Then generator.NumberFormat = Me.NumberFormat.CreateFormatObject()
      Return generator
    End Function

  End Class

End Namespace
