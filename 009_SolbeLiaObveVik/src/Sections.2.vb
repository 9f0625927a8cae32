' Defines the parts that make up filename definitions and the containers that hold them. The parts
' are a reference to a vault section, a literal string, a separator string and the platform
' directory separator; the containers are file-name definitions, directory-name definitions, and
' the built-in FileNamesSection that gathers file-name definitions. Each section writes a new
' fn-namespace element with a fresh GUID Id when created, and the parts override DisplayName to
' show what they hold.
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class VaultRootSection
        Inherits FilenameDefinitionElementSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <fn:VaultRoot Id=<%= Guid.NewGuid.ToString %> VaultRef=<%= String.Empty %>/>
        End Function

        <IsProfileSectionReference()>
        <PropertyCategory("GeneralProperties")>
        Public Property Vault As EpdmVaultSection
            Get
                ' Vault is stored as a reference to another profile section of type
                ' EpdmVaultSection; the getter can yield Nothing, which DisplayName handles.
                Return Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue
            End Get
            Set(value As EpdmVaultSection)
                Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim vaultSection = Me.Vault
                ' With no vault referenced, the name shows as "?" instead of failing on a null
                ' reference; otherwise it is the referenced vault's Name.
                If vaultSection Is Nothing Then Return "?"
                Return vaultSection.Name
            End Get
        End Property
    End Class

    Public Class StringLiteralSection
        Inherits FilenameDefinitionElementSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <fn:String Id=<%= Guid.NewGuid.ToString %> Value=<%= String.Empty %>/>
        End Function

        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property Value As String
            Get
                Return Me.[Property]("Value").Value
            End Get
            Set(value As String)
                Me.[Property]("Value").Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Puts the literal in quotes after the base display name. For example, base name
                ' String and Value abc give String "abc", and an empty Value shows as String "".
                Return String.Format("{0} ""{1}""", MyBase.DisplayName, Me.Value)
            End Get
        End Property
    End Class

    Public Class SeparatorSection
        Inherits FilenameDefinitionElementSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <fn:Separator Id=<%= Guid.NewGuid.ToString %> Value=<%= String.Empty %>/>
        End Function

        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property Value As String
            Get
                Return Me.[Property]("Value").Value
            End Get
            Set(value As String)
                Me.[Property]("Value").Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Same format as the string literal, so a Value of "-" after base name Separator
                ' shows Separator "-".
                Return String.Format("{0} ""{1}""", MyBase.DisplayName, Me.Value)
            End Get
        End Property
    End Class

    Public Class DirectorySeparatorSection
        Inherits FilenameDefinitionElementSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <fn:DirectorySeparator Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' The character shown is IO.Path.DirectorySeparatorChar of the running platform:
                ' "\" on Windows, "/" on Unix-like systems. The element stores no value for it.
                Return String.Format("{0} ""{1}""", MyBase.DisplayName, IO.Path.DirectorySeparatorChar)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A definition written as fn:FileNameDefinition; shared behaviour sits in
    ''' FileNameDefinitionSectionBase, and this is the element type FileNamesSection reads during
    ''' legacy parsing.
    ''' </summary>
    Public Class FileNameDefinitionSection
        Inherits FileNameDefinitionSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <fn:FileNameDefinition Id=<%= Guid.NewGuid.ToString %>/>
        End Function
    End Class

    ''' <summary>
    ''' Same base as FileNameDefinitionSection but written as fn:DirectoryNameDefinition, so the two
    ''' kinds are told apart by element name.
    ''' </summary>
    Public Class DirectoryNameDefinitionSection
        Inherits FileNameDefinitionSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub


        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <fn:DirectoryNameDefinition Id=<%= Guid.NewGuid.ToString %>/>
        End Function
    End Class

    ''' <summary>
    ''' Built-in root for file-name definitions, written as fn:FileNameDefinitions.
    ''' </summary>
    Public Class FileNamesSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()

        End Sub

        Protected Overrides Sub ParseLegacyData()

            ' Detaches the element before parsing, guarded because Remove throws
            ' InvalidOperationException when there is no parent; the child definitions move with
            ' the element.
            If Me.Element.Parent IsNot Nothing Then
                Me.Element.Remove()
            End If

            ' Only fn:FileNameDefinition children are read here; this query does not select
            ' fn:DirectoryNameDefinition elements.
            ParseLegacyData(Of FileNameDefinitionSection)(Me.Element.<fn:FileNameDefinition>, "Filename Definitions", Nothing)

            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <fn:FileNameDefinitions/>
        End Function
    End Class

End Namespace
