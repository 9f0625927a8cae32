Imports System.ComponentModel

Namespace SolbeLia.ObveVik
''' <summary>
''' Table export whose naming, target directory and extension come from the referenced ExportSection
''' whenever one is set.
''' </summary>
Public Class TableExportDocumentOutputSection
    Inherits ExportOutputSection

    ''' <summary>
    ''' Creates a new instance of a <see cref="TableExportDocumentOutputSection"/>.
    ''' </summary>
    ''' <param name="parent">The parent profile section un which this section will reside.</param>
    ''' <param name="serializedSection">The serialized section that was to be imported, or <c>Nothing</c> when creating a new instance.</param>
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a <see cref="TableExportDocumentOutputSection"/>.
    ''' </summary>
    ''' <param name="e">The serialized section contained in an <see cref="System.Xml.Linq.XElement"/> that is to be imported.</param>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Gets or sets the table and format of a table export should use.
    ''' </summary>
    <IsProfileSectionReference>
    <Category("Behavior")>
    Public Property Export As ExportSection
        Get
            Return Me.TypedProperty(Of ExportSection)(NameOf(Export)).TypedValue
        End Get
        Set(value As ExportSection)
            Me.TypedProperty(Of ExportSection)(NameOf(Export)).TypedValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            Dim F = Me.Export
            If F Is Nothing Then Return String.Empty
            ' With no ExportSection the extension is empty.
            Return F.DefaultFileExtension
        End Get
    End Property

    ''' <inheritdoc/>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return New System.Xml.Linq.XElement(XName.Get("TableExportDocumentOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"),
                                                New System.Xml.Linq.XAttribute(XName.Get("Id").LocalName, Guid.NewGuid.ToString),
                                                New System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "cw", XName.Get("TableExportDocumentOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").NamespaceName))
    End Function

    <IsProfileSectionReference>
    <Category("FileNaming")>
    Public Overrides Property FileNameDefinition As FileNameDefinitionSection
        Get
            ' When Export is set, file naming is read from and written to that ExportSection, not
            ' to this section. Values stored here while Export was Nothing are then hidden.
            Dim F = Me.Export
            If F Is Nothing Then Return MyBase.FileNameDefinition
            Return F.FileNameDefinition
        End Get
        Set(value As FileNameDefinitionSection)
            Dim F = Me.Export
            If F Is Nothing Then
                MyBase.FileNameDefinition = value
            Else
                F.FileNameDefinition = value
            End If
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("TargetDirectory")>
    Public Overrides Property DirectoryNameDefinition As DirectoryNameDefinitionSection
        Get
            ' Same delegation as FileNameDefinition: the referenced ExportSection wins when
            ' present.
            Dim F = Me.Export
            If F Is Nothing Then Return MyBase.DirectoryNameDefinition
            Return F.DirectoryNameDefinition
        End Get
        Set(value As DirectoryNameDefinitionSection)
            Dim F = Me.Export
            If F Is Nothing Then
                MyBase.DirectoryNameDefinition = value
            Else
                F.DirectoryNameDefinition = value
            End If
        End Set
    End Property

    <IsEditableProperty>
    Public Overrides Property TargetDirectory As String
        Get
            ' Same delegation: setting this while Export is set changes the ExportSection's
            ' directory.
            Dim F = Me.Export
            If F Is Nothing Then Return MyBase.TargetDirectory
            Return F.TargetDirectory
        End Get
        Set(value As String)
            Dim F = Me.Export
            If F Is Nothing Then
                MyBase.TargetDirectory = value
            Else
                F.TargetDirectory = value
            End If
        End Set
    End Property

End Class
End Namespace
