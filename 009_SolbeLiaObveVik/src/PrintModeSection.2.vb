Imports System.ComponentModel

Namespace SolbeLia.ObveVik
''' <summary>
''' Represents a specific print mode.
''' </summary>
''' <seealso cref="ExportModeSection"/>
Public Class PrintModeSection
    Inherits BatchProcessModeSection

    ''' <summary>
    ''' Creates a new instance of a <see cref="PrintModeSection"/>.
    ''' </summary>
    ''' <param name="parent">The parent profile section un which this section will reside.</param>
    ''' <param name="serializedSection">The serialized section that was to be imported, or <c>Nothing</c> when creating a new instance.</param>
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a <see cref="PrintModeSection"/>.
    ''' </summary>
    ''' <param name="e">The serialized section contained in an <see cref="System.Xml.Linq.XElement"/> that is to be imported.</param>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each call writes a new Guid as Id.
        Return New System.Xml.Linq.XElement(XName.Get("PrintMode", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"),
                                                New System.Xml.Linq.XAttribute(XName.Get("Id").LocalName, Guid.NewGuid.ToString),
                                                New System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "cw", XName.Get("PrintMode", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").NamespaceName))
    End Function


    Protected Overrides Sub ParseLegacyData()
        ' Old PrintProfile children are imported as PrintProfileSection items under "Print
        ' profiles".
        ParseLegacyData(Of PrintProfileSection)(Me.Element.Elements(XName.Get("PrintProfile", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")), "Print profiles", Nothing)

        'from version 4 to version 5, we renamed "PrintMode" to "ExportMode"
        Dim n = Me.Element.Attribute("Name")
        If n IsNot Nothing AndAlso Not String.IsNullOrEmpty(n.Value) Then
            Dim s As String = "PrintMode"
            ' Only "PrintMode" followed by a numeric suffix is renamed, so "PrintMode3" becomes
            ' "ExportMode3". "PrintMode" alone or "PrintModeA" stays as it is.
            If n.Value.StartsWith(s) Then
                Dim suffix = n.Value.Substring(s.Length)
                If IsNumeric(suffix) Then
                    n.Value = n.Value.Replace(s, "ExportMode")
                End If
            End If
        End If

        MyBase.ParseLegacyData() 'execute parent code after because modes name may be required by parent code
    End Sub

    ''' <summary>
    ''' Specifies whether this mode is visible/available when a part is active.
    ''' </summary>
    <IsEditableProperty>
    <Category("Visibility")>
    Public Property VisibleInParts As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(VisibleInParts)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(VisibleInParts)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether this mode is visible/available when an assembly is active.
    ''' </summary>
    <IsEditableProperty>
    <Category("Visibility")>
    Public Property VisibleInAssemblies As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(VisibleInAssemblies)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(VisibleInAssemblies)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether this mode is visible/available when a drawing is active.
    ''' </summary>
    <IsEditableProperty>
    <Category("Visibility")>
    Public Property VisibleInDrawings As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(VisibleInDrawings)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(VisibleInDrawings)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether this mode is visible/available when no file is active.
    ''' </summary>
    <IsEditableProperty>
    <Category("Visibility")>
    Public Property VisibleInNoDocument As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(VisibleInNoDocument)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(VisibleInNoDocument)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Tests whether this profile section is visible/available for the specified <see cref="DocumentType"/>.
    ''' </summary>
    ''' <param name="documentType">The <see cref="DocumentType"/> to test this item against.</param>
    ''' <returns><c>True</c> when this section is valid for the specified document type; <c>False</c> otherwise.</returns>
    Public Overrides Function IsValidFor(documentType As Interfaces.Cad.DocumentType?) As Boolean
        ' No active document is decided only by VisibleInNoDocument.
        If Not documentType.HasValue Then Return Me.VisibleInNoDocument
        Select Case documentType
            Case Interfaces.Cad.DocumentType.Part
                Return Me.VisibleInParts
            Case Interfaces.Cad.DocumentType.Assembly
                Return Me.VisibleInAssemblies
            Case Interfaces.Cad.DocumentType.Drawing
                Return Me.VisibleInDrawings
        End Select
        ' Any DocumentType other than part, assembly or drawing is never valid for this mode.
        Return False
    End Function

End Class
End Namespace
