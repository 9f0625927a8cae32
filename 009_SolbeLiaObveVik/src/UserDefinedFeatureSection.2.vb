' Represents a feature in the profile that can contain nested feature sections and can be written
' out to a file of its own. CreateChildren builds a child section for each child element, choosing
' the section type by the element's local name. Export builds a target path from FileName, Name
' and the names of the enclosing features. ExportAs then resolves that path against the profile
' directory, creates any missing folders and saves the document that ToXDocument produces.
Imports System.IO
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Extensions
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Public Class UserDefinedFeatureSection
    Inherits FeatureSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Name doubles as the display name, so ToString gives, for example, "User defined feature
    ''' Bracket" for a feature named Bracket.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return Name
        End Get
    End Property

    <IsEditableProperty>
    Public Property Name() As String
        Get
            Return Me.Property("Name").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("Name").Value = Value
        End Set
    End Property
    <IsEditableProperty>
    Public Property Description() As String
        Get
            Return Me.Property("Description").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("Description").Value = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("Behavior")>
    Public Property ExportOnSaveAs() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("ExportOnSaveAs").TypedValue
        End Get
        Set(ByVal Value As Boolean)
            Me.TypedProperty(Of Boolean)("ExportOnSaveAs").TypedValue = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("Behavior")>
    Public Property HideSubFeatures() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("HideSubFeatures").TypedValue
        End Get
        Set(ByVal Value As Boolean)
            Me.TypedProperty(Of Boolean)("HideSubFeatures").TypedValue = Value
        End Set
    End Property
    <IsFileInfoProperty("ObveVik Feature Files (*.cwfx)|*.cwfx")>
    <Category("Behavior")>
    Public Property FileName() As FileInfo
        Get
            Return Me.TypedProperty(Of FileInfo)("FileName").TypedValue
        End Get
        Set(ByVal Value As FileInfo)
            Me.TypedProperty(Of FileInfo)("FileName").TypedValue = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return "User defined feature " & DisplayName
    End Function

    Public Function ToXDocument() As XDocument
        Dim doc = New XDocument()
        ' The element from GetElementToSerialize becomes the single root of a new document, which
        ' ExportAs writes to disk.
        doc.Add(GetElementToSerialize())
        Return doc
    End Function

    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:Feature Id=<%= Guid.NewGuid.ToString() %>/>
        Return e
    End Function

    Public Overrides Sub CreateChildren()
        ' Matching is done on the local name alone, so the namespace prefix does not matter. Child
        ' elements with any other name are not added as sections here.
        For Each e In Element.Elements
            Select Case e.Name.LocalName
                Case "Feature"
                    Me.AddChild(Of UserDefinedFeatureSection)(New UserDefinedFeatureSection(e), Nothing)
                Case "CreateSectionFeature"
                    Me.AddChild(Of UserDefinedFeatureSection)(New CreateSectionFeatureSection(e), Nothing)
                Case "FileBasedFeature"
                    Me.AddChild(Of UserDefinedFeatureSection)(New FileBasedFeatureSection(e), Nothing)
                Case "BuiltinFeature"
                    Me.AddChild(Of UserDefinedFeatureSection)(New BuiltinFeatureSection(e), Nothing)
                Case "ActivityArgument"
                    Me.AddChild(Of UserDefinedFeatureSection)(New ActivityArgumentSection(e), Nothing)
                Case "FeatureSetting"
                    Me.AddChild(Of UserDefinedFeatureSection)(New FeatureSettingSection(e), Nothing)
            End Select
        Next

        MyBase.CreateChildren()
    End Sub

    Public Sub ExportAs(ByVal fileName As String)
        ' A relative name is joined to the profile's DirectoryName by plain concatenation, with no
        ' separator added. For example, "C:\p\" and "a.cwfx" give "C:\p\a.cwfx", but without the
        ' trailing backslash the result would be "C:\pa.cwfx".
        If String.IsNullOrEmpty(fileName) Then Throw New InvalidOperationException("Unable to export feature with empty filename.")
        If Not Path.IsPathRooted(fileName) Then
            ' A relative name cannot be resolved when the profile has no directory, so it is
            ' rejected.
            If String.IsNullOrEmpty(Me.RootSection.Profile.DirectoryName) Then Throw New InvalidOperationException("")
            fileName = Me.RootSection.Profile.DirectoryName & fileName
        End If
        Dim directory = New DirectoryInfo(Path.GetDirectoryName(fileName))
        ' DirectoryInfo.Create also creates any missing parent folders, so nested feature paths
        ' from Export can be saved in a single step.
        If Not directory.Exists Then directory.Create()
        ToXDocument().Save(fileName)
    End Sub

    Public Sub Export()
        ' Nothing is exported until a FileName has been set.
        If FileName Is Nothing Then Return

        Dim exportName = FileName.FullName
        If String.IsNullOrEmpty(exportName) Then exportName = Name
        ' A name with no extension gets ".cwfx" appended, so "Bracket" becomes "Bracket.cwfx".
        If String.IsNullOrEmpty(Path.GetExtension(exportName)) Then exportName &= ".cwfx"
        ' For a relative name, the loop climbs through the parents for as long as each one is a
        ' UserDefinedFeatureSection and prefixes that parent's Name. For example, Bracket.cwfx
        ' inside feature Sub inside feature Top becomes Top\Sub\Bracket.cwfx. The loop stops at
        ' the first parent that is not a feature.
        If Not Path.IsPathRooted(exportName) Then
            Dim parentFeature As UserDefinedFeatureSection = Me
            Do
                parentFeature = TryCast(parentFeature.Parent, UserDefinedFeatureSection)
                If parentFeature IsNot Nothing Then exportName = parentFeature.Name & Path.DirectorySeparatorChar & exportName
            Loop While parentFeature IsNot Nothing
        End If
        ExportAs(exportName)
    End Sub

End Class

End Namespace
