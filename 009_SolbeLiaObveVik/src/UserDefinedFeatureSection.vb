' Describes a user-defined feature that can nest other features and can be saved as a standalone
' .cwfx feature file. CreateChildren turns each child XML element into a section according to its
' local name. ToXDocument wraps the serialized element in a new document. Export builds a file
' path from FileName, or from Name when that is empty, adds the .cwfx extension when there is
' none, and prefixes a relative path with the names of the enclosing user-defined features.
' ExportAs then resolves a relative path against the profile directory, creates any missing
' folder, and saves the file.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    <ValidChildSectionType(GetType(UserDefinedFeatureSection))>
    <ValidChildSectionType(GetType(BuiltinFeatureSection))>
    <ValidChildSectionType(GetType(FileBasedFeatureSection))>
    Public Class UserDefinedFeatureSection
        Inherits FeatureSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The display name is the Name property itself, so an unnamed feature shows whatever the
        ''' "Name" property currently holds.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return Name
            End Get
        End Property

        <IsEditableProperty>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <IsEditableProperty>
        Public Property Description As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ExportOnSaveAs As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ExportOnSaveAs").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ExportOnSaveAs").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property HideSubFeatures As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("HideSubFeatures").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("HideSubFeatures").TypedValue = value
            End Set
        End Property


        ''' <summary>
        ''' The attribute's text uses the file-dialog filter format: a description, then "|", then
        ''' the pattern, here *.cwfx.
        ''' </summary>
        <IsFileInfoProperty("ObveVik Feature Files (*.cwfx)|*.cwfx")>
        <PropertyCategory("Behavior")>
        Public Property FileName As FileInfo
            Get
                Return Me.TypedProperty(Of FileInfo)("FileName").TypedValue
            End Get
            Set(value As FileInfo)
                Me.TypedProperty(Of FileInfo)("FileName").TypedValue = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "User defined feature " + DisplayName
        End Function

        ''' <summary>
        ''' Only the element returned by GetElementToSerialize becomes the document root.
        ''' </summary>
        Public Function ToXDocument() As XDocument
            Dim featureDocument = New XDocument()
            featureDocument.Add(GetElementToSerialize())
            Return featureDocument
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <cw:Feature Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' Elements with local names not listed here are not added by this loop.
        ''' MyBase.CreateChildren runs after the loop.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            For Each child In Element.Elements
                Select Case child.Name.LocalName
                    Case "Feature"
                        AddChild(New UserDefinedFeatureSection(child))
                    Case "CreateSectionFeature"
                        AddChild(New CreateSectionFeatureSection(child))
                    Case "FileBasedFeature"
                        AddChild(New FileBasedFeatureSection(child))
                    Case "BuiltinFeature"
                        AddChild(New BuiltinFeatureSection(child))
                    Case "ActivityArgument"
                        AddChild(New ActivityArgumentSection(child))
                    Case "FeatureSetting"
                        AddChild(New FeatureSettingSection(child))
                End Select
            Next
            MyBase.CreateChildren()
        End Sub

        ''' <summary>
        ''' Rejects an empty name before touching the file system.
        ''' </summary>
        Public Sub ExportAs(fileName As String)
            If String.IsNullOrEmpty(fileName) Then
                Throw New System.InvalidOperationException("Unable to export feature with empty filename.")
            End If
            If Not Path.IsPathRooted(fileName) Then
                ' A relative path needs the profile's directory to resolve against, so an empty
                ' directory name throws.
                If String.IsNullOrEmpty(RootSection.Profile.DirectoryName) Then
                    Throw New System.InvalidOperationException("")
                End If
                ' The two strings are joined without a separator being added. For example,
                ' "C:\Profiles\" plus "Parts\Bolt.cwfx" gives "C:\Profiles\Parts\Bolt.cwfx".
                fileName = RootSection.Profile.DirectoryName + fileName
            End If
            ' The target folder is created when missing, because XDocument.Save throws when the
            ' directory does not exist.
            Dim d = New DirectoryInfo(System.IO.Path.GetDirectoryName(fileName))
            If Not d.Exists Then
                d.Create()
            End If
            Me.ToXDocument.Save(fileName)
        End Sub

        Public Sub Export()
            ' When no FileName is set, nothing is exported.
            If FileName IsNot Nothing Then
                Dim fn = FileName.FullName
                If String.IsNullOrEmpty(fn) Then
                    fn = Name
                End If
                ' For example, "Bolt" becomes "Bolt.cwfx", while "Bolt.xml" keeps its extension.
                If String.IsNullOrEmpty(Path.GetExtension(fn)) Then
                    fn = fn & ".cwfx"
                End If
                ' Walks up through the parents while they are UserDefinedFeatureSection, putting
                ' each name in front of the path, and stops at the first parent of another type.
                ' For example, "Bolt.cwfx" inside "Fasteners" inside "Hardware" becomes
                ' "Hardware\Fasteners\Bolt.cwfx".
                If Not Path.IsPathRooted(fn) Then
                    Dim parentFeature = Me
                    Do While parentFeature IsNot Nothing
                        parentFeature = TryCast(parentFeature.Parent, UserDefinedFeatureSection)
                        If parentFeature IsNot Nothing Then
                            fn = parentFeature.Name & System.IO.Path.DirectorySeparatorChar & fn
                        End If
                    Loop
                End If
                Me.ExportAs(fn)
            End If
        End Sub

    End Class


End Namespace
