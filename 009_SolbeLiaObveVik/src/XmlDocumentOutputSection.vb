' Describes an XML document output section. It holds post-processing settings (extension and
' stylesheet), content options (mass properties, top-level only, a table view to export through)
' and the decimal separator as profile properties. The only derived member is FileExtensionToUse,
' which returns the user's FileExtension unchanged. The section is stored as a
' cw:XmlDocumentOutput element with a new GUID Id.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class XmlDocumentOutputSection
        Inherits ExportOutputSection


#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This overload accepts a ModesSection as the parent, so the section can be created under
        ''' either parent type.
        ''' </summary>
        Public Sub New(ByVal parent As ModesSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

#End Region

#Region "Properties"

        <IsEditableProperty(), PropertyCategory("PostProcessing")>
        Public Property FileExtension As String
            Get
                ' The value is stored as free text and is not checked or normalized here.
                Return [Property]("FileExtension").Value
            End Get
            Set(value As String)
                [Property]("FileExtension").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("PostProcessing")>
        Public Property StylesheetFileName As String
            Get
                Return [Property]("StylesheetFileName").Value
            End Get
            Set(value As String)
                [Property]("StylesheetFileName").Value = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property IncludeMassProperties As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property ExportTopLevelOnly As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' This is a reference to another profile section, an ItemTableSection, held as a typed
        ''' property rather than as text.
        ''' </summary>
        <IsProfileSectionReference(), PropertyCategory("Behavior")>
        Public Property ExportUsingTableView As ItemTableSection
            Get
                Return Me.TypedProperty(Of ItemTableSection)("ExportUsingTableView").TypedValue
            End Get
            Set(value As ItemTableSection)
                Me.TypedProperty(Of ItemTableSection)("ExportUsingTableView").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("NumberFormat")>
        Public Property DecimalSeparator As String
            Get
                ' The separator is kept as an editable string, with no length or content rule
                ' applied here.
                Return [Property]("DecimalSeparator").Value
            End Get
            Set(value As String)
                [Property]("DecimalSeparator").Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property FileExtensionToUse() As String
            Get
                ' The user's text is returned as is. Other output sections here return values with
                ' a leading dot, such as ".dwg", and this value is not adjusted to match.
                Return FileExtension
            End Get
        End Property

#End Region

#Region "Base Class Overrides"

        Protected Overrides Function CreateElement() As XElement
            ' Each call creates a new GUID Id for the element.
            Dim me_e = <cw:XmlDocumentOutput Id=<%= Guid.NewGuid.ToString %>/>
            Return me_e
        End Function

#End Region

    End Class
End Namespace
