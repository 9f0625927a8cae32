' Defines a CSV export section that adds a header-line switch and a delimiter to the shared export
' settings, and fixes the default file extension to .csv. Both settings are read and written
' through named properties of the underlying element.
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.example/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class CsvExportSection
        Inherits ExportSection
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
#Region "Public common properties"
        ''' <summary>
        ''' Determines if a header line with variable names should be added to the export file.
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="Boolean"/>
        ''' </value>
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property IncludeHeaders() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IncludeHeaders").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IncludeHeaders").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Kept as a string through the untyped accessor, so the stored value is not limited to one
        ''' character.
        ''' </summary>
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property Delimiter() As String
            Get
                Return MyBase.Property("Delimiter").Value
            End Get
            Set(ByVal value As String)
                MyBase.Property("Delimiter").Value = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Constant, unlike XmlExportSection, whose default extension comes from its editable
        ''' FileExtension property.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultFileExtension() As String
            Get
                Return ".csv"
            End Get
        End Property
        Protected Overrides Function CreateElement() As XElement
            ' New elements get a fresh Guid string as their Id.
            Return <cw:CsvExport Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
    End Class
End Namespace
