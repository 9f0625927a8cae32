' Declares two export section types and one container section. CsvExportSection and
' XmlExportSection store their output options in the base property store by name, and each reports
' the file extension its export uses by default. TableViewsSection is a built-in section that
' reads its legacy TableView children as ItemTableSection entries and names itself after its
' enclosing mode.
Namespace SolbeLia.ObveVik

  Public Class CsvExportSection
    Inherits ExportSection

    Public Sub New (parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New (parent, serializedSection)
    End Sub

    Public Sub New (e As XElement)
      MyBase.New (e)
    End Sub

    Public Sub New ()
    End Sub

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property IncludeHeaders As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IncludeHeaders").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("IncludeHeaders").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Delimiter As String
      Get
        ' Delimiter is read through the default indexer, which returns the untyped property,
        ' rather than through TypedProperty.
        Return Me("Delimiter").Value
      End Get
      Set (value As String)
        Me("Delimiter").Value = value
      End Set
    End Property

    ''' <summary>
    ''' The CSV extension is fixed and cannot be configured, unlike the XML export's extension.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultFileExtension As String
      Get
        Return ".csv"
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim ns As System.Xml.Linq.XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim e As XElement = New XElement(ns + "CsvExport")
      e.Add(New XAttribute(XNamespace.None + "Id", Guid.NewGuid.ToString))
      e.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
      Return e
    End Function

  End Class

  Partial Public Class XmlExportSection
    Inherits ExportSection

    Public Sub New (parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New (parent, serializedSection)
    End Sub

    Public Sub New (e As XElement)
      MyBase.New (e)
    End Sub

    ''' <summary>
    ''' Only a section created with this constructor gets this default. Sections built from an
    ''' XElement or from a serialized section keep whatever value was stored.
    ''' </summary>
    Public Sub New ()
      Me.IncludePositionNumbers = True ' Default to emitting position numbers
    End Sub

    <IsEditableProperty>
    <PropertyCategory("PostProcessing")>
    Public Property FileExtension As String
      Get
        Return Me("FileExtension").Value
      End Get
      Set (value As String)
        Me("FileExtension").Value = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("PostProcessing")>
    Public Property StylesheetFileName As String
      Get
        Return Me("StylesheetFileName").Value
      End Get
      Set (value As String)
        Me("StylesheetFileName").Value = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property IndentElements As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IndentElements").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("IndentElements").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' The property is editable but hidden from the editor, so it can only be set from stored data
    ''' or from code.
    ''' </summary>
    <IsEditableProperty>
    <HideInEditor>
    <PropertyCategory("Behavior")>
    Public Property IncludeMassProperties As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property IncludeEmptyValues As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IncludeEmptyValues").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("IncludeEmptyValues").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Schema As XmlExportSchema
      Get
        Return Me.TypedProperty(Of XmlExportSchema)("Schema").TypedValue
      End Get
      Set (value As XmlExportSchema)
        Me.TypedProperty(Of XmlExportSchema)("Schema").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property IncludePositionNumbers As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IncludePositionNumbers").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("IncludePositionNumbers").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Returns FileExtension as stored, with no fallback, so it is empty whenever no extension has
    ''' been set.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultFileExtension As String
      Get
        Return Me.FileExtension
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim ns As System.Xml.Linq.XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim e As XElement = New XElement(ns + "XmlExport")
      e.Add(New XAttribute(XNamespace.None + "Id", Guid.NewGuid.ToString))
      e.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
      Return e
    End Function

  End Class

  Public Class TableViewsSection 
    Inherits BuiltinProfileSection

    Friend Sub New ()
      MyBase.New
    End Sub

    Friend Sub New (e As XElement)
      MyBase.New (e)
    End Sub

    ''' <summary>
    ''' The section's own element is detached first when it has a parent, since XNode.Remove throws
    ''' when there is no parent. Each TableView child is then parsed as an ItemTableSection under
    ''' the "Table views" label, and only after that does the base parsing run.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData ()
      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim tagName = ns + "TableView"
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove
      End If
      Me.ParseLegacyData (Of ItemTableSection)(Me.Element.Elements(tagName), "Table views", Nothing)
      MyBase.ParseLegacyData
    End Sub

    ''' <summary>
    ''' Unlike the export sections, this element gets no Id attribute, only the "cw" namespace
    ''' declaration.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim e = New XElement (ns + "TableViews")
      e.Add (New XAttribute (XNamespace.Xmlns + "cw", ns))
      Return e
    End Function

    Public Overrides Function ToString () As String
      ' Needs a ModeSection ancestor, because the result of FindParent is used directly. For
      ' example, a mode shown as "Edit" gives "Edit / Table Views".
      Return String.Format ("{0} / Table Views", Me.FindParent(Of ModeSection).DisplayName)
    End Function

  End Class

End Namespace
