' Profile section describing an export to an Excel workbook, with template and table settings
' stored as named properties on the section element. CreateChildren attaches one built-in
' top-level variables child and caches it for the TopLevelVariables property, which stays Nothing
' until CreateChildren has run. New elements get a fresh GUID Id, and the default output extension
' is .xlsx.
Imports System
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	Public Class ExcelExportSection
		Inherits ExportSection

#Region "Constructors"

		Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(ByVal e As XElement)
			MyBase.New(e)
		End Sub

		Public Sub New()
		End Sub

#End Region 'Constructors

		Public Overrides Sub CreateChildren()
			' The base CreateChildren is not called here; the child is added with three Nothing
			' arguments and the section that AddChild returns is kept in the field.
			Me._topLevelVariables = MyBase.AddChild(Of ExcelExportTopLevelVariablesSection)(Nothing, Nothing, Nothing)
		End Sub

		Protected Overrides Function CreateElement() As XElement
			' Each call makes a new GUID, so every freshly created element gets a distinct Id.
			Return <cw:ExcelExport Id=<%= Guid.NewGuid().ToString() %>/>
		End Function

#Region "Properties"

		Private _topLevelVariables As ExcelExportTopLevelVariablesSection

		Public ReadOnly Property TopLevelVariables() As ExcelExportTopLevelVariablesSection
			Get
				Return Me._topLevelVariables
			End Get
		End Property

		Public Overrides ReadOnly Property DefaultFileExtension() As String
			Get
				Return ".xlsx"
			End Get
		End Property

#Region "Template"

		<IsEditableProperty()>
		<PropertyCategory("Template")>
		Public Property TemplateFileName() As String
			Get
				' The string settings go through Property(...).Value, while the integer and
				' boolean settings below read and write through TypedProperty(Of T).
				Return Me.Property("TemplateFileName").Value
			End Get
			Set(ByVal value As String)
				Me.Property("TemplateFileName").Value = value
			End Set
		End Property

		<IsEditableProperty()>
		<PropertyCategory("Template")>
		Public Property TableRangeName() As String
			Get
				Return Me.Property("TableRangeName").Value
			End Get
			Set(ByVal value As String)
				Me.Property("TableRangeName").Value = value
			End Set
		End Property

		<IsEditableProperty()>
		<PropertyCategory("Template")>
		Public Property TopLevelPreviewRangeName() As String
			Get
				Return Me.Property("TopLevelPreviewRangeName").Value
			End Get
			Set(ByVal value As String)
				Me.Property("TopLevelPreviewRangeName").Value = value
			End Set
		End Property

		<IsEditableProperty()>
		<PropertyCategory("Template")>
		Public Property TopLevelPreviewImageHeight() As Integer
			Get
				Return Me.TypedProperty(Of Integer)("TopLevelPreviewImageHeight").TypedValue
			End Get
			Set(ByVal value As Integer)
				Me.TypedProperty(Of Integer)("TopLevelPreviewImageHeight").TypedValue = value
			End Set
		End Property

#End Region

#Region "Table"

		''' <summary>
		''' These settings sit in the Table region but carry the Template category attribute, the
		''' same as the template settings above.
		''' </summary>
		<IsEditableProperty()>
		<PropertyCategory("Template")>
		Public Property ExcludeHeaderRow() As Boolean
			Get
				Return Me.TypedProperty(Of Boolean)("ExcludeHeaderRow").TypedValue
			End Get
			Set(ByVal value As Boolean)
				Me.TypedProperty(Of Boolean)("ExcludeHeaderRow").TypedValue = value
			End Set
		End Property

		<IsEditableProperty()>
		<PropertyCategory("Template")>
		Public Property ExcludeTopLevelRow() As Boolean
			Get
				Return Me.TypedProperty(Of Boolean)("ExcludeTopLevelRow").TypedValue
			End Get
			Set(ByVal value As Boolean)
				Me.TypedProperty(Of Boolean)("ExcludeTopLevelRow").TypedValue = value
			End Set
		End Property

		<IsEditableProperty()>
		<PropertyCategory("Template")>
		Public Property PreviewImageHeight() As Integer
			Get
				Return Me.TypedProperty(Of Integer)("PreviewImageHeight").TypedValue
			End Get
			Set(ByVal value As Integer)
				Me.TypedProperty(Of Integer)("PreviewImageHeight").TypedValue = value
			End Set
		End Property

#End Region

#End Region

	End Class

End Namespace
