' An output that takes its settings from a referenced ExportSection. The file extension comes from
' that section's default. File name definition, directory name definition and target directory are
' read from, and written to, the referenced section when it is set. When no export is referenced,
' these three properties fall back to the values this output keeps itself.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Runner
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class TableExportDocumentOutputSection
    Inherits ExportOutputSection

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub
    <Category("Behavior")>
    <IsProfileSectionReference()>
    Public Property Export() As ExportSection
      Get
        Return TypedProperty(Of ExportSection)("Export").TypedValue
      End Get
      Set(ByVal value As ExportSection)
        TypedProperty(Of ExportSection)("Export").TypedValue = value
      End Set
    End Property

    Public Overrides ReadOnly Property FileExtensionToUse() As String
      Get
        ' The Export reference is read once into a local so the null check and the use see the
        ' same object.
        Dim exp = Export
        If exp Is Nothing Then
          ' With no export referenced, the extension is empty.
          Return String.Empty
        Else
          Return exp.DefaultFileExtension
        End If
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Return <cw:TableExportDocumentOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    ''' <summary>
    ''' When an export is referenced, the setter writes into that ExportSection rather than this
    ''' output, so the change is visible through the export section itself.
    ''' </summary>
    <Category("FileNaming")>
    <IsProfileSectionReference()>
    Public Overrides Property FileNameDefinition() As FileNameDefinitionSection
      Get
        Dim exp = Export
        If exp Is Nothing Then
          Return MyBase.FileNameDefinition
        Else
          Return exp.FileNameDefinition
        End If
      End Get
      Set(ByVal value As FileNameDefinitionSection)
        Dim exp = Export
        If exp Is Nothing Then
          MyBase.FileNameDefinition = value
        Else
          exp.FileNameDefinition = value
        End If
      End Set
    End Property
    ''' <summary>
    ''' This follows the same delegation as FileNameDefinition: the referenced export wins, and base
    ''' storage is used only when none is set.
    ''' </summary>
    <Category("TargetDirectory")>
    <IsProfileSectionReference()>
    Public Overrides Property DirectoryNameDefinition() As DirectoryNameDefinitionSection
      Get
        Dim exp = Export
        If exp Is Nothing Then
          Return MyBase.DirectoryNameDefinition
        Else
          Return exp.DirectoryNameDefinition
        End If
      End Get
      Set(ByVal value As DirectoryNameDefinitionSection)
        Dim exp = Export
        If exp Is Nothing Then
          MyBase.DirectoryNameDefinition = value
        Else
          exp.DirectoryNameDefinition = value
        End If
      End Set
    End Property
    ''' <summary>
    ''' Delegates in the same way, and unlike the two properties above it has no Category attribute.
    ''' </summary>
    <IsEditableProperty()>
    Public Overrides Property TargetDirectory() As String
      Get
        Dim exp = Export
        If exp Is Nothing Then
          Return MyBase.TargetDirectory
        Else
          Return exp.TargetDirectory
        End If
      End Get
      Set(ByVal value As String)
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
