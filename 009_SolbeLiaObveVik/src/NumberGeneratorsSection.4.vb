Imports System.ComponentModel
Imports SolbeLia.Library.Xml
Imports SolbeLia.NumberGenerator
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  ''' <summary>
  ''' Represents the
  ''' <cw:NumberGenerators>
  ''' element of the profile.xml file
  ''' </summary>
  Public Class NumberGeneratorsSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Returns a new list on each call. A child that is not a NumberGeneratorSectionBase makes
    ''' DirectCast throw InvalidCastException.
    ''' </summary>
    Public ReadOnly Property AllNumberGenerators As IEnumerable(Of NumberGeneratorSectionBase)
      Get
        Dim result As New List(Of NumberGeneratorSectionBase)()
        For Each child In Me.Children
          result.Add(DirectCast(child, NumberGeneratorSectionBase))
        Next
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Default property, so a generator can be looked up by reference directly on the section.
    ''' </summary>
    Default Public ReadOnly Property GetGenerator(ref As String) As NumberGeneratorSectionBase
      Get
        Return Me.FindChild(Of NumberGeneratorSectionBase)(ref)
      End Get
    End Property

    ''' <summary>
    ''' Move elements from Connections node 
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      ' Detaches this element from its parent, if it has one, before the generators under
      ' Connections are parsed.
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      Call Me.ParseLegacyData(Of NumberGeneratorSectionBase)(Me.Element.Elements(), "Connections",
        Function(e As XElement)
          Dim localName As String = e.Name.LocalName
          Select Case localName
            Case "XmlNumberGenerator"
              Return New XmlNumberGeneratorSection(e)
            Case "EpdmNumberGenerator"
              Return New EpdmNumberGeneratorSection(e)
            Case Else
              Throw New InvalidOperationException("Unrecognized number generator type")
          End Select
        End Function)
      MyBase.ParseLegacyData()
    End Sub


    Protected Overrides Function CreateElement() As XElement
      Return <cw:NumberGenerators/>
    End Function

  End Class

  Partial Public Class EpdmNumberGeneratorSection
    Inherits NumberGeneratorSectionBase

    Public Sub New(parent As NumberGeneratorsSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Overrides Sub CreateChildren()
      ' Nothing when the element has no SerialNumberName attribute.
      Me._serialNumberName = Me.Element.@SerialNumberName
      MyBase.CreateChildren()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Creates a new epdm number generator
    ''' </summary>
    ''' <returns>The new element created</returns>
    Protected Overrides Function CreateElement() As XElement
      Return <cw:EpdmNumberGenerator Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    ''' <summary>
    ''' Gets or sets the Vault to use for reading or writing values with an Epdm number generator
    ''' </summary>
    ''' <value>The vault to use for reading and writing values</value>
    <Category("GeneralProperties"), IsProfileSectionReference()>
    Public Property Vault() As EpdmVaultSection
      Get
        Return Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue
      End Get
      Set(value As EpdmVaultSection)
        Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the serial number to update with incremented sequential values
    ''' </summary>
    ''' <value>A unique string identifying the serial number</value>
    Public Shadows Property SerialNumberName() As String
      Get
        Return Me._serialNumberName
      End Get
      Set(value As String)
        ' An unchanged value leaves the element untouched.
        If Me._serialNumberName = value Then
          Return
        Else
          Me.Element.@SerialNumberName = value
          Me._serialNumberName = value
        End If
      End Set
    End Property

    Public Overrides Function CreateGenerator() As NumberGeneratorBase
      ' Vault must be set, because its Element is read here.
      Dim generator As NumberGenerator.EpdmNumberGenerator = New NumberGenerator.EpdmNumberGenerator(Me.SerialNumberName, Vault.Element)
      Return generator
    End Function

  End Class

  Public Class XmlNumberGeneratorSection
    Inherits NumberGeneratorSectionBase

    Public Sub New(parent As NumberGeneratorsSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Gets a value indicating if this section is built in to ObveVik
    ''' </summary>
    ''' <value>False, because this type of section can be created, replaced or deleted from the Profile Explorer</value>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
      Get
        Return False
      End Get
    End Property

    Public ReadOnly Property NumberFormat() As NumberFormatSection
      Get
        Return Me.FindChildren(Of NumberFormatSection)().FirstOrDefault()
      End Get
    End Property

    <IsFileInfoProperty("Counter Files(*.cwnumx)|*.cwnumx|All files (*.*)|*.*"), Category("GeneralProperties")>
    Public Property FileName As IO.FileInfo
      Get
        Return Me.TypedProperty(Of IO.FileInfo)("FileName").TypedValue
      End Get
      Set(value As IO.FileInfo)
        Me.TypedProperty(Of IO.FileInfo)("FileName").TypedValue = value
      End Set
    End Property

    <Category("GeneralProperties"), IsEditableProperty()>
    Public Property CounterRef As String
      Get
        Return Me.Property("CounterRef").Value
      End Get
      Set(value As String)
        Me.Property("CounterRef").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Without a file name, the counter lives only in memory. A path that is not rooted is joined
    ''' to the profile directory with exactly one separator. For example, "C:\Profiles" and
    ''' "count.cwnumx" give "C:\Profiles\count.cwnumx".
    ''' </summary>
    Public Function CreateCounterDocument() As CounterDocument

      If Me.FileName Is Nothing Then
        Return New SimpleCounterDocument()
      End If

      Dim fullFilename = Me.FileName.ToString()
      If IO.Path.IsPathRooted(fullFilename) = False Then
        Dim directory As String = Me.RootSection.Profile.DirectoryName
        If Not String.IsNullOrEmpty(directory) AndAlso Not directory.EndsWith(IO.Path.DirectorySeparatorChar) Then
          directory &= IO.Path.DirectorySeparatorChar
        End If
        fullFilename = String.Format("{0}{1}", directory, fullFilename)
      End If

      ' An existing counter file takes precedence over the copy embedded in the profile.
      If IO.File.Exists(fullFilename) = True Then
        Return CounterDocument.Load(fullFilename, Me.CounterRef)
      Else
        ' The first child element of this section other than the number format is written out as
        ' the counter file and then loaded, so later calls find the file on disk.
        Dim counterDocElement As XElement = Me.Element.Elements().FirstOrDefault(Function(x) x.Name <> GetXmlNamespace(cw) + "NumberFormat")
        If counterDocElement Is Nothing Then
          Return New SimpleCounterDocument()
        Else
          Dim doc As XDocument = New XDocument()
          doc.Add(New XElement(counterDocElement))
          doc.Save(fullFilename)
          Return CounterDocument.Load(fullFilename, Me.CounterRef)
        End If
      End If

    End Function

    ''' <summary>
    ''' Creates a new XmlNumberGenerator object with a reference to the values in this section.
    ''' </summary>
    ''' <returns>A new NumberGeneratorBase object.</returns>
    ''' <remarks>The XmlNumberGenerator will have a reference to the file specified in this section unless no
    ''' file name is specified here, in which case the Xml element will be used as the counter document.</remarks>
    Public Overrides Function CreateGenerator() As NumberGeneratorBase
      ' The generator receives the unresolved file name and the profile directory, not the path
      ' built in CreateCounterDocument.
      Dim generator As NumberGenerator.XmlNumberGenerator = New NumberGenerator.XmlNumberGenerator(Me.FileName, Me.CounterRef, Me.RootSection.Profile.DirectoryName)
      ' NumberFormat is optional. Without it, the generator keeps the format it was constructed
      ' with.
      If Not Me.NumberFormat Is Nothing Then
        DirectCast(generator, NumberGeneratorBase).NumberFormat = Me.NumberFormat.CreateFormatObject()
      End If
      Return generator
    End Function

    ''' <summary>
    ''' Returns the XElement should be used to persist the current settings of this section.
    ''' </summary>
    ''' <returns>An XElement to serialize.</returns>
    ''' <remarks>This is called by the GetSerializedSection method called by the ProfileWriter.Write
    ''' method to persist the current settings of this section.</remarks>
    Friend Overrides Function GetElementToSerialize() As XElement
      ' Embeds the current counter file in the serialized profile, the reverse of the write in
      ' CreateCounterDocument. Path resolution must match CreateCounterDocument. When the file is
      ' missing, nothing is embedded.
      Dim e As XElement = MyBase.GetElementToSerialize()
      If Not Me.FileName Is Nothing Then
        Dim fullFilename As String = Me.FileName.ToString()
        If IO.Path.IsPathRooted(fullFilename) = False Then
          Dim directory As String = Me.RootSection.Profile.DirectoryName
          If Not String.IsNullOrEmpty(directory) AndAlso Not directory.EndsWith(IO.Path.DirectorySeparatorChar) Then
            directory &= IO.Path.DirectorySeparatorChar
          End If
          fullFilename = String.Format("{0}{1}", directory, fullFilename)
        End If
        If IO.File.Exists(fullFilename) = True Then
          Dim doc As XDocument = XDocument.Load(fullFilename)
          ' The root already belongs to the loaded document, so Add attaches a copy of it.
          e.Add(doc.Root)
        End If
      End If
      Return e
    End Function

  End Class

  ''' <summary>
  ''' A NumberFormatSection represents
  ''' <cw:NumberFormat>
  ''' element of the profile.xml file 
  ''' </summary>
  ''' <remarks>Instances of this class are contained in instances of XmlNumberGenerator</remarks>
  Public Class NumberFormatSection
    Inherits UserDefinedProfileSection
    Protected Sub New(parent As NumberGeneratorSectionBase, serializedSection As SerializedProfileSection)
      MyBase.New(TryCast(parent, ProfileSection), serializedSection)
    End Sub

    Friend Sub New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Returns a separate object, so later edits to this section do not reach generators already
    ''' created.
    ''' </summary>
    Public Function CreateFormatObject() As NumberFormat
      Dim format As New NumberFormat()
      format.NumberOfDigits = Me.Digits
      format.Prefix = Me.Prefix
      format.Suffix = Me.Suffix
      Return format
    End Function

    Protected Overrides Function CreateElement() As XElement
      ' A new format element starts with an Increment of 1.
      Return <cw:NumberFormat Id=<%= Guid.NewGuid().ToString() %> Increment="1"/>
    End Function

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    <Category("GeneralProperties"), IsEditableProperty()> _
    Public Shadows Property Name() As String
      Get
        Return Me.Property("Name").Value
      End Get
      Set(value As String)
        Me.Property("Name").Value = value
      End Set
    End Property

    <IsEditableProperty(), Category("ValueFormat")> _
    Public Property Digits() As Integer
      Get
        Return Me.TypedProperty(Of Integer)("Digits").TypedValue
      End Get
      Set(value As Integer)
        Me.TypedProperty(Of Integer)("Digits").TypedValue = value
      End Set
    End Property

    <IsEditableProperty(), Category("ValueFormat")> _
    Public Property Prefix() As String
      Get
        Return Me.Property("Prefix").Value
      End Get
      Set(value As String)
        Me.Property("Prefix").Value = value
      End Set
    End Property

    <IsEditableProperty(), Category("ValueFormat")> _
    Public Property Suffix() As String
      Get
        Return Me.Property("Suffix").Value
      End Get
      Set(value As String)
        Me.Property("Suffix").Value = value
      End Set
    End Property

  End Class

End Namespace
