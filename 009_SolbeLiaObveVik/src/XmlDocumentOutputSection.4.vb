' Settings for an XML export output: the file extension, an optional stylesheet, whether mass
' properties are included, whether only the top level is exported, and a referenced item table
' view. The extension used for output is the stored FileExtension returned as is. CreateElement
' gives each new section an XmlDocumentOutput element with a fresh GUID Id.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Runner
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class XmlDocumentOutputSection
    Inherits ExportOutputSection

    Public Overrides ReadOnly Property FileExtensionToUse() As String
      Get
        ' The stored text is returned unchanged, with no default and no added dot, so an empty
        ' setting gives an empty extension.
        Return FileExtension
      End Get
    End Property
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub


    <IsEditableProperty()>
    <Category("PostProcessing")>
    Public Property FileExtension() As String
      Get
        Return [Property]("FileExtension").Value
      End Get
      Set(ByVal value As String)
        [Property]("FileExtension").Value = value
      End Set
    End Property

    <Category("PostProcessing")>
    <IsEditableProperty()>
    Public Property StylesheetFileName() As String
      Get
        Return [Property]("StylesheetFileName").Value
      End Get
      Set(ByVal value As String)
        [Property]("StylesheetFileName").Value = value
      End Set
    End Property
    <IsEditableProperty()>
    <Category("Behavior")>
    Public Property IncludeMassProperties() As Boolean
      Get
        Return TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue = value
      End Set
    End Property
    <Category("Behavior")>
    <IsEditableProperty()>
    Public Property ExportTopLevelOnly() As Boolean
      Get
        Return TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue = value
      End Set
    End Property
    ''' <summary>
    ''' Holds a reference to an ItemTableSection, marked as a profile-section reference, instead of
    ''' storing table settings of its own.
    ''' </summary>
    <Category("Behavior")>
    <IsProfileSectionReference()>
    Public Property ExportUsingTableView() As ItemTableSection
      Get
        Return TypedProperty(Of ItemTableSection)("ExportUsingTableView").TypedValue
      End Get
      Set(ByVal value As ItemTableSection)
        TypedProperty(Of ItemTableSection)("ExportUsingTableView").TypedValue = value
      End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
      ' The new element gets a fresh GUID, so each XML output section has its own Id.
      Return <cw:XmlDocumentOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

  End Class
End Namespace
