Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.example/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class XmlExportSection
        Inherits ExportSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        ''' <summary>
        ''' Only a newly created section defaults IncludePositionNumbers to True. Sections loaded
        ''' from XML keep their stored value.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Me.IncludePositionNumbers = True
        End Sub

#Region "Post processing"
        <IsEditableProperty()>
        <PropertyCategory("PostProcessing")>
        Public Overloads Property FileExtension() As String
            Get
                Return MyBase.Property("FileExtension").Value
            End Get
            Set(ByVal value As String)
                MyBase.Property("FileExtension").Value = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("PostProcessing")>
        Public Property StylesheetFileName() As String
            Get
                Return MyBase.Property("StylesheetFileName").Value
            End Get
            Set(value As String)
                MyBase.Property("StylesheetFileName").Value = value
            End Set
        End Property
#End Region
#Region "Behavior"
        ''' <summary>
        ''' Determines if the XML file generated should be indented.
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="Boolean"/> 
        ''' </value>
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property IndentElements() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IndentElements").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IndentElements").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Determines if mass properties should be exported for items in the item list.
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="Boolean"/> 
        ''' </value>
        ''' 
        ''' <remarks>
        ''' Include Mass Properties is an obsolete property, it is ignored. Instead, elements or properties should be included in the export schema with the appropriate IsMassPropertyRequired set to True.
        ''' </remarks>
        ''' 
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        <HideInEditor()>
        Public Property IncludeMassProperties() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Determines if elements and properties that return empty or null values should still be included in the export file. 
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="Boolean"/>
        ''' </value>
        ''' 
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property IncludeEmptyValues() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IncludeEmptyValues").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IncludeEmptyValues").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' The schema is a nested XmlExportSchema type that is stored like the other typed
        ''' properties.
        ''' </summary>
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property Schema() As XmlExportSection.XmlExportSchema
            Get
                Return Me.TypedProperty(Of XmlExportSection.XmlExportSchema)("Schema").TypedValue
            End Get
            Set(ByVal value As XmlExportSection.XmlExportSchema)
                Me.TypedProperty(Of XmlExportSection.XmlExportSchema)("Schema").TypedValue = value
            End Set
        End Property

        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Overloads Property IncludePositionNumbers() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IncludePositionNumbers").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IncludePositionNumbers").TypedValue = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Unlike the CSV export, there is no fixed fallback. The result is whatever FileExtension
        ''' holds, which may be empty or Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultFileExtension() As String
            Get
                Return Me.FileExtension
            End Get
        End Property
        ''' <summary>
        ''' Each new XML export element gets its own GUID Id.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:XmlExport Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
    End Class
End Namespace
