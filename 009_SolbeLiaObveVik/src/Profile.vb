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
            Document = New XDocument(New XElement(XName.Get("Profile", ProfileNamespace),
                New XElement(XName.Get("Header", ProfileNamespace), New XElement(XName.Get("ProfileDescription", ProfileNamespace)), New XElement(XName.Get("Comments", ProfileNamespace)))))
        End Sub

        Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
            Me.New()
            _serviceContainer = serviceContainer
        End Sub

        Private Shared Function CreateSchemaSource() As ISchemaSource
            ' The profile schemas sit in a "Schemas" folder beside this assembly.
            Return New SchemaSource(Path.Combine(Path.GetDirectoryName(GetType(Profile).Assembly.Location), "Schemas"))
        End Function

        ''' <summary>
        ''' 6.0.0, converted from 5.10.0 with the style sheet Profile.5.10.0.To.6.0.0.xslt.
        ''' </summary>
        Protected Overrides Function CreateDefinition() As DocumentVersionDefinition
            Return New DocumentVersionDefinition(New DocumentVersionDefinition("Profile", New DocumentVersion(5, 10, 0)), New DocumentVersion(6, 0, 0))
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
            If DataCacheSource IsNot Nothing Then DataCacheSource.LoadPreNotify(Me)
            _root = New RootSection(Me)
            _root.CreateChildren()
            _root.ParseLegacyData()
            If DataCacheSource IsNot Nothing Then DataCacheSource.LoadPostNotify(Me)
        End Sub

        Private Function ProfileElement(name As String, Optional ns As String = ProfileNamespace) As XElement
            Return DocumentElement.Element(XName.Get(name, ns))
        End Function

        ''' <summary>
        ''' The folder of the profile file, ending in a separator: the file and folder names the
        ''' profile holds are relative to it and are joined to it as they stand.
        ''' </summary>
        Public Shadows Property DirectoryName As String
            Get
                Dim name = MyBase.DirectoryName
                If String.IsNullOrEmpty(name) OrElse name.EndsWith(Path.DirectorySeparatorChar) Then Return name
                Return name & Path.DirectorySeparatorChar
            End Get
            Set(value As String)
                MyBase.DirectoryName = value
            End Set
        End Property

        ''' <summary>
        ''' The Lists element of the profile (list sources and the cached data).
        ''' </summary>
        Public ReadOnly Property Lists As XElement
            Get
                Return ProfileElement("Lists")
            End Get
        End Property

        Public ReadOnly Property NumberGenerators As XElement
            Get
                Return ProfileElement("NumberGenerators")
            End Get
        End Property

        Public ReadOnly Property VariableDefinitions As XElement
            Get
                Return ProfileElement("VariableDefinitions", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
            End Get
        End Property

        Public ReadOnly Property Features As XElement
            Get
                Return ProfileElement("Features")
            End Get
        End Property

        Public ReadOnly Property DataSets As XElement
            Get
                Return ProfileElement("DataSets")
            End Get
        End Property

        ''' <summary>
        ''' The DataSources element of the profile (the sources that fill the data sets).
        ''' </summary>
        Public ReadOnly Property DataSources As XElement
            Get
                Return ProfileElement("DataSources")
            End Get
        End Property

        ''' <summary>
        ''' The ParameterDefinitions element of the profile (definitions, at any depth in groups).
        ''' </summary>
        Public ReadOnly Property ParameterDefinitions As XElement
            Get
                Return ProfileElement("ParameterDefinitions", "http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd")
            End Get
        End Property

        Public ReadOnly Property ParameterLinkDefinitions As XElement
            Get
                Return ProfileElement("ParameterLinkDefinitions", "http://www.solbelia.com/Schemas/Cad/ParameterLink.1.1.0.xsd")
            End Get
        End Property

        ''' <summary>
        ''' The profile's own settings (its set:SettingResource element, added on first use); edits
        ''' go into the profile document.
        ''' </summary>
        Public ReadOnly Property Settings As SolbeLia.Library.Settings.SettingResource
            Get
                Dim element = ProfileElement("SettingResource", "http://www.solbelia.com/Schemas/Settings.1.1.0.xsd")
                If element Is Nothing Then
                    element = New XElement(XName.Get("SettingResource", "http://www.solbelia.com/Schemas/Settings.1.1.0.xsd"))
                    DocumentElement.Add(element)
                End If
                Return New SolbeLia.Library.Settings.SettingResource(element)
            End Get
        End Property

        ''' <summary>
        ''' The profile's script: the script host element (language, assembly references, code).
        ''' </summary>
        Public ReadOnly Property Script As XElement
            Get
                Return ProfileElement("Script", "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")
            End Get
        End Property

        ''' <summary>
        ''' The profile editor shows the sections of suppressed features when this is set.
        ''' </summary>
        Public Property ShowSuppressedSections As Boolean

        ''' <summary>
        ''' The undo manager of the host (the profile editor); Nothing where changes are not undoable.
        ''' </summary>
        Public ReadOnly Property UndoManager As SolbeLia.Library.Application.UndoManager
            Get
                If _serviceContainer Is Nothing Then Return Nothing
                Return _serviceContainer.GetService(Of SolbeLia.Library.Application.UndoManager)()
            End Get
        End Property

        ''' <summary>
        ''' Where the lists of this profile are cached; given by the host as a service.
        ''' </summary>
        Public ReadOnly Property DataCacheSource As DataCacheSource
            Get
                If _serviceContainer Is Nothing Then Return Nothing
                Return _serviceContainer.GetService(Of DataCacheSource)()
            End Get
        End Property

        ''' <summary>
        ''' The SQLite file that caches the lists: the host's cache file for this profile, or a file
        ''' beside the profile.
        ''' </summary>
        Public ReadOnly Property DatabaseFileName As String
            Get
                If DataCacheSource IsNot Nothing Then Return DataCacheSource.GetCacheFileName(FullPath)
                Return Path.ChangeExtension(FullPath, ".db")
            End Get
        End Property

        ''' <summary>
        ''' The Id of the active environment, kept on the Environments element.
        ''' </summary>
        Public Property ActiveEnvironmentRef As String
            Get
                Dim environments = ProfileElement("Environments")
                If environments Is Nothing Then Return String.Empty
                Return If(environments.@ActiveEnvironmentRef, String.Empty)
            End Get
            Set(value As String)
                Dim environments = ProfileElement("Environments")
                If environments Is Nothing Then
                    environments = New XElement(XName.Get("Environments", ProfileNamespace))
                    DocumentElement.Add(environments)
                End If
                environments.@ActiveEnvironmentRef = value
            End Set
        End Property

        ''' <summary>
        ''' The value of an environment variable of the active environment; a secret is given only
        ''' where the caller may hold one. Unknown names give an empty string.
        ''' </summary>
        Public Function GetEnv(variableName As String, canBeSecret As Boolean) As String
            If _root Is Nothing OrElse _root.Environments Is Nothing Then Return String.Empty
            Dim activeRef = ActiveEnvironmentRef
            Dim environment = _root.Environments.FindImmediateChildren(Of EnvironmentSection)(Function(e) e.Id = activeRef).FirstOrDefault()
            If environment Is Nothing Then Return String.Empty
            Dim variable = environment.FindImmediateChildren(Of EnvironmentVariableSectionBase)(Function(v) v.Name = variableName).FirstOrDefault()
            If variable Is Nothing Then Return String.Empty
            If TypeOf variable Is EnvironmentSecretSection AndAlso Not canBeSecret Then Return String.Empty
            Return variable.GetValue()
        End Function

        ''' <summary>
        ''' Every attribute under <paramref name="element"/> whose name ends in
        ''' <paramref name="suffix"/>, grouped by value.
        ''' </summary>
        Public Function GetAttributesBySuffix(element As XElement, suffix As String) As Dictionary(Of String, List(Of XAttribute))
            Dim result As New Dictionary(Of String, List(Of XAttribute))
            For Each attribute In element.DescendantsAndSelf().Attributes()
                If Not attribute.Name.LocalName.EndsWith(suffix, StringComparison.Ordinal) Then Continue For
                If Not result.ContainsKey(attribute.Value) Then result.Add(attribute.Value, New List(Of XAttribute))
                result(attribute.Value).Add(attribute)
            Next
            Return result
        End Function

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
