Imports System.Xml.XPath
Imports System.Xml.Schema

Imports SolbeLia.Library.Xml

''' <summary>
''' Release-notes document type whose versioning comes from the base class; the definition below
''' covers schema versions 1.0.0 and 1.1.0.
''' </summary>
Public Class ReleaseNotesDocument
  Inherits VersionedXmlDocument

#Region "ctor"
  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(schemaSource As ISchemaSource, stylesheetSource As IStyleSheetSource)
    MyBase.New(schemaSource, stylesheetSource)
  End Sub
#End Region

#Region "Methods"
  ''' <summary>
  ''' Each definition wraps the previous one, so a newer schema version is added by wrapping the
  ''' returned chain once more.
  ''' </summary>
  Protected Overrides Function CreateDefinition() As DocumentVersionDefinition
    '
    ' Create a DocumentVersionDefinition for a family of document for a given type
    ' of DTS object.
    '
    Dim definition As New DocumentVersionDefinition("ReleaseNotes", New DocumentVersion(1, 0, 0))

    '
    ' Add all schema versions to the definition
    '
    definition = New DocumentVersionDefinition(definition, New DocumentVersion(1, 1, 0))

    '
    ' Return the definition
    '
    Return definition
  End Function
#End Region

End Class
