' Number generator section whose counters are kept in an XML counter file, or in memory when no
' file is set. A file name that is not rooted is resolved against the profile's directory, both
' when opening the counter document and when serializing, and serializing embeds the file's
' current contents in the element. CreateCounterDocument writes the file from the section's first
' child element when it does not exist yet. CreateGenerator passes the raw file name, the counter
' reference and the profile directory to an XmlNumberGenerator.
Imports System.IO
Imports System.Xml.Linq
Imports SolbeLia.NumberGenerator

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' represents a obvevik profile xml number generator section
    ''' </summary>
    Public Class XmlNumberGeneratorSection
        Inherits NumberGeneratorSectionBase

#Region "Constructors"

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

#End Region 'Constructors

        Public Overrides ReadOnly Property IsBuiltinSection() As [Boolean]
            Get
                Return False
            End Get
        End Property


#Region "File Name"

        <IsFileInfoProperty("Counter Files(*.cwnumx)|*.cwnumx|All files (*.*)|*.*")>
        <PropertyCategory("GeneralProperties")>
        Public Property FileName() As FileInfo
            Get
                Return TypedProperty(Of FileInfo)("FileName").TypedValue
            End Get
            Set(ByVal value As FileInfo)
                TypedProperty(Of FileInfo)("FileName").TypedValue = value
            End Set
        End Property

#End Region

#Region "Reference"

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property CounterRef() As String
            Get
                Return Me.Property("CounterRef").Value
            End Get
            Set(ByVal value As String)
                Me.Property("CounterRef").Value = value
            End Set
        End Property

#End Region

        Public Function CreateCounterDocument() As CounterDocument
            'if the user chose not to have a FileName, create a memory-only document
            If FileName Is Nothing Then
                Return New SimpleCounterDocument()
            End If

            Dim path As String = FileName.FullName
            ' A path that is not rooted gets the profile directory, with a trailing separator
            ' added if missing, as a prefix; an empty or Nothing directory leaves the name
            ' unchanged.
            If Not Io.Path.IsPathRooted(FileName.FullName) Then
                Dim current As String = RootSection.Profile.DirectoryName

                If Not String.IsNullOrEmpty(current) AndAlso Not current.EndsWith(Io.Path.DirectorySeparatorChar) Then
                    current += Io.Path.DirectorySeparatorChar
                End If

                path = current & path
            End If
            ' An existing file is loaded together with CounterRef, and nothing is written.
            If System.IO.File.Exists(path) Then
                Return CounterDocument.Load(path, CounterRef)
            End If

            'no file is present so create an empty one using the first number Generator element as its data
            Dim root As XElement = Element.Elements.FirstOrDefault
            If root Is Nothing Then
                'no elements are present so just create an empty document
                Return New SimpleCounterDocument()
            End If

            Dim doc As New XDocument()
            ' New XElement(root) deep-copies the child, so the section's own element is left
            ' unchanged when the copy goes into the new document.
            doc.Add(New XElement(root))

            ' Save writes to the resolved path and throws if its directory does not exist; the new
            ' file is then read back through CounterDocument.Load.
            doc.Save(path)

            Return CounterDocument.Load(path, CounterRef)
        End Function

        Public Overrides Function CreateGenerator() As NumberGeneratorBase
            ' Unlike CreateCounterDocument, the path is not resolved here; the generator receives
            ' the profile directory as a separate argument.
            Dim generator As New XmlNumberGenerator(FileName, CounterRef, RootSection.Profile.DirectoryName)
            If NumberFormat IsNot Nothing Then
                generator.NumberFormat = NumberFormat.CreateFormatObject()
            End If

            Return generator
        End Function

        ''' <summary>
        ''' Extends the base element with the counter file's root when the file exists, so a
        ''' serialized section carries the current counter data; with no FileName or no file the
        ''' element is returned as the base built it.
        ''' </summary>
        Friend Overrides Function GetElementToSerialize() As XElement
            Dim element As XElement = MyBase.GetElementToSerialize
            If FileName IsNot Nothing Then
                Dim path As String = FileName.FullName
                If Not Io.Path.IsPathRooted(path) Then
                    Dim directoryName As String = RootSection.Profile.DirectoryName
                    If Not String.IsNullOrEmpty(directoryName) AndAlso Not directoryName.EndsWith(Io.Path.DirectorySeparatorChar) Then
                        directoryName += Io.Path.DirectorySeparatorChar
                    End If

                    path = directoryName & path
                End If
                If System.IO.File.Exists(path) Then
                    Dim connDocument As XDocument = XDocument.Load(path)
                    ' connDocument.Root already has a parent, so Add places a copy of it in the
                    ' element.
                    element.Add(connDocument.Root)
                End If
            End If
            Return element
        End Function

    End Class

End Namespace
