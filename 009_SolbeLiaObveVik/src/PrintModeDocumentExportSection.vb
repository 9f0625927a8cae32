' Holds the output settings shared by file-export print modes: where files go, how directory and
' file names are built, and which extension to write. Subclasses supply the raw extension through
' FileExtensionToUse and may ask for the document to be activated before export.
' EffectiveFileExtension combines that extension with the upper-case flag. Each setting lives in
' the inherited property store, under a key that is the same as the property's name.
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Represents options for printing a batch of sheets (of a part or a specific drawing view)
    ''' using a Vector Export (such as DWG or DXF) as the facet printing.
    ''' </summary>
    Public MustInherit Class PrintModeDocumentExportSection
        Inherits PrintModeOutputSection

        ''' <summary>
        ''' Each concrete export type must return the extension it writes, and
        ''' EffectiveFileExtension reads it again on every call.
        ''' </summary>
        Public MustOverride ReadOnly Property FileExtensionToUse As String

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub


        <IsEditableProperty>
        <PropertyCategory("TargetDirectory")>
        Public Overridable Property TargetDirectory() As String
            Get
                Return [Property]("TargetDirectory").Value
            End Get
            Set(value As String)
                [Property]("TargetDirectory").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Points to another profile section that defines file naming, and is read and written as a
        ''' typed value rather than as the raw string used for TargetDirectory.
        ''' </summary>
        <IsProfileSectionReference>
        <PropertyCategory("FileNaming")>
        Public Overridable Property FileNameDefinition As FileNameDefinitionSection
            Get
                Return TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue
            End Get
            Set(value As FileNameDefinitionSection)
                TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue = value
            End Set
        End Property


        <IsEditableProperty>
        <PropertyCategory("FileNaming")>
        Public Property UseUpperCaseFileExtension() As Boolean
            Get
                Return TypedProperty(Of Boolean)("UseUpperCaseFileExtension").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("UseUpperCaseFileExtension").TypedValue = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("TargetDirectory")>
        Public Overridable Property DirectoryNameDefinition As DirectoryNameDefinitionSection
            Get
                Return TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue
            End Get
            Set(value As DirectoryNameDefinitionSection)
                TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue = value
            End Set
        End Property


        Public ReadOnly Property EffectiveFileExtension As String
            Get
                ' Upper-casing uses the invariant culture so the result does not depend on the
                ' machine's locale: ".dxf" becomes ".DXF" when UseUpperCaseFileExtension is set,
                ' and stays ".dxf" otherwise.
                Dim ext As String = FileExtensionToUse
                If UseUpperCaseFileExtension Then
                    ext = ext.ToUpperInvariant()
                End If
                Return ext
            End Get
        End Property

        ''' <summary>
        ''' indicates that Solidworks needs to activate the drawing for exporting to be successful
        ''' </summary>
        Public Overridable Function RequiresActivatingDocument() As Boolean
            ' Base export types report no need for activation, and subclasses override this to
            ' return True when the export only succeeds on an active document.
            Return False
        End Function
    End Class
End Namespace
