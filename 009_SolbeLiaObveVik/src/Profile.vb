Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' An ObveVik profile (.cwpx): the versioned XML document whose root element is read as the
    ''' tree of profile sections under Root.
    ''' </summary>
    Public Class Profile
        Inherits VersionedXmlDocument

        Private Const ProfileNamespace As String = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

        Private ReadOnly _serviceContainer As Interfaces.Application.IServiceContainer
        Private _root As RootSection

        Public Sub New()
            MyBase.New(CreateSchemaSource(), New ResourceStyleSheetSource(GetType(Profile).Assembly))
        End Sub

        Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
            Me.New()
            _serviceContainer = serviceContainer
        End Sub

        Private Shared Function CreateSchemaSource() As ISchemaSource
            ' The profile schemas sit in a "Schemas" folder beside this assembly.
            Return New SchemaSource(Path.Combine(Path.GetDirectoryName(GetType(Profile).Assembly.Location), "Schemas"))
        End Function

        Protected Overrides Function CreateDefinition() As DocumentVersionDefinition
            Return New DocumentVersionDefinition("Profile", New DocumentVersion(6, 0, 0))
        End Function

        Public ReadOnly Property ServiceContainer As Interfaces.Application.IServiceContainer
            Get
                Return _serviceContainer
            End Get
        End Property

        ''' <summary>
        ''' The root section; Nothing until a document is loaded.
        ''' </summary>
        Public ReadOnly Property Root As RootSection
            Get
                Return _root
            End Get
        End Property

        Protected Overrides Sub LoadPostNotify(conversionResult As ConversionResult)
            MyBase.LoadPostNotify(conversionResult)
            _root = New RootSection(Me)
            _root.CreateChildren()
        End Sub

        ''' <summary>
        ''' The version of the profile in the file, read from its root element's schema namespace
        ''' (…/Profile.major.minor.build.xsd); Nothing when the namespace names no version.
        ''' </summary>
        Public Shared Function GetProfileVersion(fileName As String) As Version
            Dim rootName As XName
            Using reader As XmlReader = XmlReader.Create(fileName)
                reader.MoveToContent()
                rootName = XName.Get(reader.LocalName, reader.NamespaceURI)
            End Using
            Dim match = Text.RegularExpressions.Regex.Match(rootName.NamespaceName, "Profile\.(\d+)\.(\d+)\.(\d+)\.xsd$")
            If Not match.Success Then
                Return Nothing
            End If
            Return New Version(CInt(match.Groups(1).Value), CInt(match.Groups(2).Value), CInt(match.Groups(3).Value))
        End Function

    End Class

End Namespace
