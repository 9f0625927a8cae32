' Holds the profile's list of number generators and maps each configured generator to a runtime
' generator object. NumberGeneratorsSection is the container: it exposes its children as generator
' sections, finds one by reference, and turns legacy child elements into typed sections.
' EpdmNumberGeneratorSection keeps a vault reference and a serial number name.
' XmlNumberGeneratorSection points at a counter file, resolved against the profile directory when
' relative, and embeds that file's contents into its serialized element. CreateCounterDocument can
' later write those embedded contents back out as the counter file when it is missing.
Imports SolbeLia.NumberGenerator
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class NumberGeneratorsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Public ReadOnly Property AllNumberGenerators As IEnumerable(Of NumberGeneratorSectionBase)
            Get
                ' Each child is copied into a new list, so callers get a snapshot, and adding to
                ' or removing from the returned list does not change the section's children.
                Dim tempList As New List(Of NumberGeneratorSectionBase)
                For Each c In Me.Children
                    tempList.Add(c)
                Next
                Return tempList
            End Get
        End Property


        ''' <summary>
        ''' As the Default property, this lets callers write section("ref") to look up a generator
        ''' by its reference string through FindChild.
        ''' </summary>
        Default Public ReadOnly Property GetGenerator(ref As String) As NumberGeneratorSectionBase
            Get
                Return Me.FindChild(Of NumberGeneratorSectionBase)([ref])
            End Get
        End Property

        Protected Overrides Sub ParseLegacyData()
            ' The element is detached from its parent, when it has one, before its legacy child
            ' elements are handed to the parser below.
            If Me.Element.Parent IsNot Nothing Then
                Me.Element.Remove()
            End If
            ' Each legacy child element goes through the factory below and is placed under the
            ' "Connections" name; only then does the base class's own legacy parsing run.
            Me.ParseLegacyData(Of NumberGeneratorSectionBase)(Me.Element.Elements(), "Connections",
                       Function(e As XElement) As NumberGeneratorSectionBase
                           ' Only the local name is compared, so the XML namespace of the legacy
                           ' element does not matter; any element name other than the two listed
                           ' stops parsing with an InvalidOperationException.
                           Select Case e.Name.LocalName
                               Case "XmlNumberGenerator"
                                   Return New XmlNumberGeneratorSection(e)
                               Case "EpdmNumberGenerator"
                                   Return New EpdmNumberGeneratorSection(e)
                               Case Else
                                   Throw New InvalidOperationException("Unrecognized number generator type")
                           End Select
                       End Function
                   )
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' The container element gets only the cw namespace declaration and no Id attribute,
            ' unlike the generator sections below, which each get a new Guid.
            Return New XElement(GetXmlNamespace(cw) + "NumberGenerators",
                                New XAttribute(XNamespace.Xmlns + "cw",
                                               GetXmlNamespace(cw).NamespaceName))
        End Function

    End Class

    Public Class EpdmNumberGeneratorSection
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
        ''' Cached copy of the SerialNumberName attribute; it stays Nothing until CreateChildren has
        ''' read it from the element.
        ''' </summary>
        Dim _serialNumberName As String

        Public Overrides Sub CreateChildren()
            ' The XML attribute axis returns Nothing when the attribute is absent, so a generator
            ' without the attribute has a Nothing serial number name.
            _serialNumberName = Me.Element.@SerialNumberName
            MyBase.CreateChildren()
        End Sub


        Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(GetXmlNamespace(cw) + "EpdmNumberGenerator",
                                New XAttribute("Id",
                                               Guid.NewGuid.ToString),
                                New XAttribute(XNamespace.Xmlns + "cw",
                                               GetXmlNamespace(cw).NamespaceName))
        End Function

        <IsProfileSectionReference, Category("GeneralProperties")>
        Public Property Vault As EpdmVaultSection
            Get
                Return Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue
            End Get
            Set(value As EpdmVaultSection)
                Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue = [value]
            End Set
        End Property

        Public Property SerialNumberName As String
            Get
                Return _serialNumberName
            End Get
            Set(value As String)
                ' VB string equality treats Nothing and "" as equal, so setting "" while the value
                ' is Nothing is a no-op and the attribute is not written.
                If _serialNumberName = value Then Return
                ' The element is updated before the cache so both hold the same value after the
                ' setter returns.
                Me.Element.@SerialNumberName = value
                _serialNumberName = value
            End Set
        End Property

        Public Overrides Function CreateGenerator() As NumberGeneratorBase
            ' The runtime generator gets the vault section's XML element, so Vault must be set
            ' before this is called.
            Return New EpdmNumberGenerator(Me.SerialNumberName, Me.Vault.Element)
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

        Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property NumberFormat As NumberFormatSection
            Get
                ' The first NumberFormatSection child is the format in use; the result is Nothing
                ' when there is none.
                Return Me.FindChildren(Of NumberFormatSection).FirstOrDefault
            End Get
        End Property

        <Category("GeneralProperties"), _
         IsFileInfoProperty("Counter Files(*.cwnumx)|*.cwnumx|All files (*.*)|*.*")>
        Public Property FileName As System.IO.FileInfo
            Get
                Return Me.TypedProperty(Of System.IO.FileInfo)("FileName").TypedValue
            End Get
            Set(value As System.IO.FileInfo)
                Me.TypedProperty(Of System.IO.FileInfo)("FileName").TypedValue = value
            End Set
        End Property

        <Category("GeneralProperties"), IsEditableProperty>
        Public Property CounterRef As String
            Get
                Return Me.[Property]("CounterRef").Value
            End Get
            Set(value As String)
                Me.[Property]("CounterRef").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Resolution order: no FileName gives an in-memory counter; an existing file is loaded;
        ''' otherwise the first embedded child element is written out as a new file and loaded, and
        ''' with no child element an in-memory counter is returned.
        ''' </summary>
        Public Function CreateCounterDocument() As CounterDocument
            'Create an in memory counter if no file name is specified
            If FileName Is Nothing Then
                Return New SimpleCounterDocument
            End If

            'Find or create counter file
            Dim counterFileName As String = Me.FileName.ToString()
            If Not System.IO.Path.IsPathRooted(counterFileName) Then
                Dim profileDirectory = Me.RootSection.Profile.DirectoryName
                If Not String.IsNullOrEmpty(profileDirectory) Then
                    If Not profileDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                        profileDirectory &= System.IO.Path.DirectorySeparatorChar
                    End If
                End If
                ' For example, "counter.cwnumx" with profile directory "C:\Profiles" becomes
                ' "C:\Profiles\counter.cwnumx"; with an empty or Nothing directory the name stays
                ' relative and resolves against the process's current directory.
                counterFileName = profileDirectory & counterFileName
            End If
            If System.IO.File.Exists(counterFileName) Then
                Return CounterDocument.Load(counterFileName, Me.CounterRef)
            End If

            'If the file does not exist then create it
            Dim rootElement As XElement = Me.Element.Elements.FirstOrDefault
            If rootElement Is Nothing Then
                Return New SimpleCounterDocument()
            End If
            Dim d As New XDocument
            ' A copy is added to the new document, so the section's own element tree is left
            ' unchanged.
            d.Add(New XElement(rootElement))
            d.Save(counterFileName)
            Return CounterDocument.Load(counterFileName, Me.CounterRef)
        End Function

        Public Overrides Function CreateGenerator() As NumberGeneratorBase
            ' The file name is passed without resolution, together with the profile directory, and
            ' any configured NumberFormat is attached to the generator afterwards.
            Dim g As New XmlNumberGenerator(Me.FileName, Me.CounterRef, Me.RootSection.Profile.DirectoryName)
            If Me.NumberFormat IsNot Nothing Then
                g.NumberFormat = Me.NumberFormat.CreateFormatObject
            End If
            Return g
        End Function

        Friend Overrides Function GetElementToSerialize() As XElement
            Dim serializedElement As XElement = MyBase.GetElementToSerialize()

            'If there is a file name defined and the file exists then serialize the file contents into the profile so
            'the profile represents a consolidated version of the profile. This allows the profile to be sent
            'as a single file without having to include the external file.
            If Me.FileName IsNot Nothing Then

                ' This path resolution must match CreateCounterDocument, or the file embedded here
                ' would not be the one that is later loaded or recreated.
                Dim counterFileName As String = Me.FileName.ToString()
                If Not System.IO.Path.IsPathRooted(counterFileName) Then
                    Dim profileDirectory = Me.RootSection.Profile.DirectoryName
                    If Not String.IsNullOrEmpty(profileDirectory) Then
                        If Not profileDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                            profileDirectory &= System.IO.Path.DirectorySeparatorChar
                        End If
                    End If
                    counterFileName = profileDirectory & counterFileName
                End If

                If System.IO.File.Exists(counterFileName) Then
                    Dim doc = XDocument.Load(counterFileName)
                    ' The counter file's root element is appended to the serialized copy, where
                    ' CreateCounterDocument can find it as the first child element; a malformed
                    ' file makes XDocument.Load throw and stops serialization.
                    serializedElement.Add(doc.Root)
                End If

            End If

            Return serializedElement
        End Function


    End Class
End Namespace
