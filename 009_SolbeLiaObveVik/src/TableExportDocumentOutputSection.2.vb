Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Provides a class that controls the parts of the export profile.
''' </summary>
Public Class TableExportDocumentOutputSection
    Inherits SolbeLia.ObveVik.ExportOutputSection

    ''' <summary>
    ''' Creates a new section
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' This overload lets the section be created with a ModesSection as its parent.
    ''' </summary>
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Initializes a new section.
    ''' </summary>
    ''' <param name="e"></param>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new section with no parent.
    ''' </summary>
    Public Sub New()
    End Sub

    <PropertyCategory("Behavior")>
    <IsProfileSectionReference()>
    Public Property Export As ExportSection
        Get
            Return TypedProperty(Of ExportSection)("Export").TypedValue
        End Get
        Set(value As ExportSection)
            TypedProperty(Of ExportSection)("Export").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets a value describing the file extension that could be used to name the file(s) to be exported.
    ''' </summary>
    ''' <value>The file extension to use.</value>
    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            ' The extension follows the referenced ExportSection, and with none referenced it is
            ' empty.
            Dim exp = Me.Export
            If exp Is Nothing Then
                Return String.Empty
            End If
            Return exp.DefaultFileExtension
        End Get
    End Property

    ''' <summary>
    ''' Creates the XElement that will be used to store the data for this object.
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each new section gets a fresh GUID Id under the TableExportDocumentOutput element name.
        Return <cw:TableExportDocumentOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function


    ''' <summary>
    ''' Gets or Sets the name definition to use for the file name.
    ''' </summary>
    ''' <value>The file name definition.</value>
    <IsProfileSectionReference()>
    <PropertyCategory("FileNaming")>
    Public Overrides Property FileNameDefinition As FileNameDefinitionSection
        Get
            ' While an Export is referenced, the file name definition is read from and written to
            ' that ExportSection, so any section referencing the same ExportSection sees the
            ' change. This section's own value is used only when Export is Nothing. Setting an
            ' Export hides that value without clearing it.
            Dim exp = Export
            If exp Is Nothing Then
                Return MyBase.FileNameDefinition
            End If
            Return exp.FileNameDefinition
        End Get
        Set(value As FileNameDefinitionSection)
            Dim exp = Export
            If exp Is Nothing Then
                MyBase.FileNameDefinition = value
            Else
                exp.FileNameDefinition = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the directory name definition to use.
    ''' </summary>
    ''' <value>The directory name definition.</value>
    <PropertyCategory("TargetDirectory")>
    <IsProfileSectionReference()>
    Public Overrides Property DirectoryNameDefinition As DirectoryNameDefinitionSection
        Get
            ' The directory name definition follows the same rule: with an Export set, reads and
            ' writes go to it instead of this section.
            Dim exp = Export
            If exp Is Nothing Then
                Return MyBase.DirectoryNameDefinition
            End If
            Return exp.DirectoryNameDefinition
        End Get
        Set(value As DirectoryNameDefinitionSection)
            Dim exp = Export
            If exp Is Nothing Then
                MyBase.DirectoryNameDefinition = value
            Else
                exp.DirectoryNameDefinition = value
            End If
        End Set
    End Property

    <IsEditableProperty()>
    Public Overrides Property TargetDirectory As String
        Get
            ' The target directory follows the same rule. Setting a directory here while Export is
            ' set changes the ExportSection, not this section.
            Dim exp = Export
            If exp Is Nothing Then
                Return MyBase.TargetDirectory
            End If
            Return exp.TargetDirectory
        End Get
        Set(value As String)
            Dim exp = Export
            If exp Is Nothing Then
                MyBase.TargetDirectory = value
            Else
                exp.TargetDirectory = value
            End If
        End Set
    End Property

End Class
End Namespace
