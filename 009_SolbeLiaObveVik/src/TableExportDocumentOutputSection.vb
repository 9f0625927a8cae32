' Describes an output section that takes its file extension and its naming and location settings
' from a referenced ExportSection. FileNameDefinition, DirectoryNameDefinition and TargetDirectory
' read from and write to Export when one is set, and otherwise use this section's own base
' storage. Setting Export therefore hides any values already stored on this section. While Export
' is set, the setters change the referenced ExportSection, not this one.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class TableExportDocumentOutputSection
        Inherits ExportOutputSection

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This overload accepts a ModesSection as the parent, in addition to a ProfileSection.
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

        <IsProfileSectionReference(), PropertyCategory("Behavior")>
        Public Property Export As ExportSection
            Get
                Return Me.TypedProperty(Of ExportSection)("Export").TypedValue
            End Get
            Set(value As ExportSection)
                Me.TypedProperty(Of ExportSection)("Export").TypedValue = value
            End Set
        End Property
#End Region

        Public Overrides ReadOnly Property FileExtensionToUse As String
            Get
                Dim exp = Export
                ' With no Export set, the extension is empty. Otherwise it is the export's
                ' DefaultFileExtension.
                Return If(exp Is Nothing, String.Empty, exp.DefaultFileExtension)
            End Get
        End Property

#Region "Overrides"

        Protected Overrides Function CreateElement() As XElement
            Dim me_e = <cw:TableExportDocumentOutput Id=<%= Guid.NewGuid.ToString %>/>
            Return me_e
        End Function

        <IsProfileSectionReference(), PropertyCategory("FileNaming")>
        Public Overrides Property FileNameDefinition As FileNameDefinitionSection
            Get
                Dim exp = Export
                ' The getter falls back to this section's own value only while no Export is
                ' referenced.
                If exp Is Nothing Then Return MyBase.FileNameDefinition
                Return exp.FileNameDefinition
            End Get
            Set(value As FileNameDefinitionSection)
                Dim exp = Export
                ' The write goes to whichever object the getter would read from, so a value set
                ' here is read back while Export stays the same.
                If exp Is Nothing Then
                    MyBase.FileNameDefinition = value
                Else
                    exp.FileNameDefinition = value
                End If
            End Set
        End Property

        <IsProfileSectionReference(), PropertyCategory("TargetDirectory")>
        Public Overrides Property DirectoryNameDefinition() As DirectoryNameDefinitionSection
            Get
                Dim exp = Export
                ' This uses the same fallback rule as FileNameDefinition: the base value applies
                ' only when there is no Export.
                If exp Is Nothing Then Return MyBase.DirectoryNameDefinition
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

        <IsEditableProperty>
        Public Overrides Property TargetDirectory As String
            Get
                Dim exp = Export
                ' Same delegation rule again. The target directory comes from the referenced
                ' export when one is set.
                If exp Is Nothing Then Return MyBase.TargetDirectory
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

#End Region

    End Class
End Namespace
