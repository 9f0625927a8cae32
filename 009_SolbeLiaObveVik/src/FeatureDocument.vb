' Versioned XML document for feature profiles, validated against schemas in a "Schemas" folder
' beside the assembly of Profile and converted with stylesheets embedded in that assembly. After
' loading, the document root is wrapped in a UserDefinedFeatureSection whose child tree is built
' at once, so Root is Nothing until a load has finished.
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.IO
Imports System.Reflection
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

  Public Class FeatureDocument : Inherits VersionedXmlDocument

    Public Sub New()
      MyBase.New(CreateSchemaSource(), CreateStylesheetSource())
    End Sub

    Private Shared Function CreateSchemaSource() As ISchemaSource
      Return New SchemaSource(Path.Combine(Path.GetDirectoryName(GetType(Profile).Assembly.Location), "Schemas"))
    End Function

    Private Shared Function CreateStylesheetSource() As IStyleSheetSource
      Return New ResourceStyleSheetSource(GetType(Profile).Assembly)
    End Function

    Protected Overrides Function CreateDefinition() As DocumentVersionDefinition
      ' Declares the document kind "Profile" at version 6.0.0 for the base's version handling.
      Return New DocumentVersionDefinition("Profile", New DocumentVersion(6, 0, 0))
    End Function

#Region "Sections"

    Private _root As UserDefinedFeatureSection
    Public ReadOnly Property Root() As UserDefinedFeatureSection
      Get
        Return _root
      End Get
    End Property

    Protected Overrides Sub LoadPostNotify(ByVal conversionResult As ConversionResult)
      ' The base load runs first so that Document.Root is ready before the section tree is built
      ' over it.
      MyBase.LoadPostNotify(conversionResult)
      _root = New UserDefinedFeatureSection(Document.Root)
      _root.CreateChildren()
    End Sub

#End Region

#Region "ReplaceIds"

    Public Sub ReplaceIds(ByVal fileBasedFeatureSection As FileBasedFeatureSection, ByVal getId As Func(Of String, String))
      ' Replaces ids across the whole document using getId as the old-to-new mapping.
      XmlElementSectionBase.GenerateNewIds(Document.Root, getId)
    End Sub

#End Region

  End Class
End Namespace
