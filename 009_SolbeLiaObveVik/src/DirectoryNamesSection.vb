' Defines XML-backed profile sections for a file-name schema: a container for directory name
' definitions that migrates legacy child elements, and element sections for parent value, page
' name, page number, original value, guid, timestamp, parameter, vault root and string literal.
' Each section reads and writes its settings through the inherited Property and TypedProperty
' accessors, keyed by name, rather than holding fields of its own. Each CreateElement override
' returns a new element in the imported namespace, and every element section's element carries a
' freshly generated Id. Some sections override DisplayName to add what they hold or reference.
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Holds the DirectoryNameDefinition children; unlike the element sections below, it also handles
''' legacy data.
''' </summary>
Public Class DirectoryNamesSection
    Inherits BuiltinProfileSection
    ''' <summary>
    ''' Wraps an XElement that already exists instead of building one through CreateElement.
    ''' </summary>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()

    End Sub

    ''' <summary>
    ''' Order matters here: the element is detached first, then its definition children are handed
    ''' to the generic parser, and the base parsing runs last.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        ' This string matches the namespace imported for the fn prefix, so the name built below is
        ' the same as fn:DirectoryNameDefinition.
        Dim ns As Xml.Linq.XNamespace = "http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"
        Dim someSectionName As Xml.Linq.XName = ns.GetName("DirectoryNameDefinition")

        ' Remove is only called while the element still has a parent. After that, Me.Element is
        ' the root of its own tree, but its children stay with it.
        If Me.Element.Parent IsNot Nothing Then
            Me.Element.Remove()
        End If
        ' Only direct children with this exact namespaced name are passed on, so children in
        ' another namespace are skipped; with no matches the sequence is empty.
        Me.ParseLegacyData(Of DirectoryNameDefinitionSection)(Me.Element.Elements(someSectionName), "DirectoryName Definitions", Nothing)

        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' The container gets no Id attribute, unlike the element sections, whose elements each get
        ' a new Guid.
        Return <fn:DirectoryNameDefinitions/>
    End Function
End Class

''' <summary>
''' Its element carries only an Id, so it has no settings of its own.
''' </summary>
Public Class ParentValueSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Guid.NewGuid runs on every call, so two new sections never share an Id; the default
        ' ToString gives the hyphenated 36-character form.
        Return <fn:ParentValue Id=<%= Guid.NewGuid.ToString %>/>
    End Function
End Class

Public Class PageNameSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads and writes the Boolean through the typed accessor under the key ExcludeIfOnlyOnePage.
    ''' The new element below has no attribute of that name.
    ''' </summary>
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property ExcludeIfOnlyOnePage() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return <fn:PageName Id=<%= Guid.NewGuid.ToString %>/>
    End Function
End Class

Public Class PageNumberSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    ''' <summary>
    ''' Same key and same typed access as on PageNameSection.
    ''' </summary>
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property ExcludeIfOnlyOnePage() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue = value
        End Set
    End Property

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return <fn:PageNumber Id=<%= Guid.NewGuid.ToString %>/>
    End Function
End Class

''' <summary>
''' Like ParentValueSection, its element holds only an Id.
''' </summary>
Public Class OriginalValueSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return <fn:OriginalValue Id=<%= Guid.NewGuid.ToString %>/>
    End Function
End Class


Public Class GuidSection
    Inherits FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return <fn:Guid Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    ''' <summary>
    ''' The format text is passed through unchanged, with no check on its content here.
    ''' </summary>
    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty()>
    Public Property Format() As String
        Get
            Return Me.Property("Format").Value
        End Get
        Set(value As String)
            Me.Property("Format").Value = value
        End Set
    End Property

End Class

Public Class TimestampSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return <fn:Timestamp Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty()>
    Public Property Format() As String
        Get
            Return Me.Property("Format").Value
        End Get
        Set(value As String)
            Me.Property("Format").Value = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads through the typed accessor, but the setter writes text with the invariant
    ''' culture, so True is stored as "True" whatever the user's locale.
    ''' </summary>
    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty()>
    Public Property UseTicks() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("UseTicks").TypedValue
        End Get
        Set(value As Boolean)
            Me.Property("UseTicks").Value = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Stored the same way as UseTicks: invariant "True" or "False" text, read back as a Boolean.
    ''' </summary>
    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty()>
    Public Property UseUtc() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("UseUtc").TypedValue
        End Get
        Set(value As Boolean)
            Me.Property("UseUtc").Value = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property
End Class


Public Class VariableValueSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A new parameter element starts with an empty ParameterRef and UseParentValueWhenEmpty
        ' set to the invariant text "False".
        Return <fn:Parameter Id=<%= Guid.NewGuid.ToString %> ParameterRef=<%= String.Empty %> UseParentValueWhenEmpty=<%= False.ToString(Globalization.CultureInfo.InvariantCulture) %>/>
    End Function

    ''' <summary>
    ''' Marked as a reference to another profile section, so the value is a VariableSection object,
    ''' not text.
    ''' </summary>
    <PropertyCategory("GeneralProperties")>
    <IsProfileSectionReference()>
    Public Property Parameter() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("Parameter").TypedValue
        End Get
        Set(value As VariableSection)
            Me.TypedProperty(Of VariableSection)("Parameter").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The setter writes invariant text, as TimestampSection does, so False is stored as "False".
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property UseParentValueWhenEmpty() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("UseParentValueWhenEmpty").TypedValue
        End Get
        Set(value As Boolean)
            Me.Property("UseParentValueWhenEmpty").Value = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Appends the referenced variable's name in quotes to the base name. For example, a base name
    ''' of Parameter and a variable named Width give Parameter "Width"; with no variable set it
    ''' gives Parameter "?".
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Dim parameterName As String = "?"
            Dim variable = Me.Parameter
            If variable IsNot Nothing Then
                parameterName = variable.Name
            End If
            Return String.Format("{0} ""{1}""", MyBase.DisplayName, parameterName)
        End Get
    End Property
End Class

''' <summary>
''' Its element starts with an empty VaultRef next to the Id.
''' </summary>
Public Class VaultRootSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return <fn:VaultRoot Id=<%= Guid.NewGuid.ToString %> VaultRef=<%= String.Empty %>/>
    End Function

    ''' <summary>
    ''' Marked as a section reference, so the value is an EpdmVaultSection object, not text.
    ''' </summary>
    <PropertyCategory("GeneralProperties")>
    <IsProfileSectionReference()>
    Public Property Vault() As EpdmVaultSection
        Get
            Return Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue
        End Get
        Set(value As EpdmVaultSection)
            Me.TypedProperty(Of EpdmVaultSection)("Vault").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other overrides, this one drops the base display name and shows only the vault's
    ''' name, or "?" when no vault is set.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Dim v = Me.Vault
            If v Is Nothing Then
                Return "?"
            End If
            Return v.Name
        End Get
    End Property
End Class

Public Class StringLiteralSection
    Inherits SolbeLia.ObveVik.FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' The literal starts as an empty Value attribute.
        Return <fn:String Id=<%= Guid.NewGuid.ToString %> Value=<%= String.Empty %>/>
    End Function

    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property Value() As String
        Get
            ' The text is returned exactly as stored.
            Return Me.Property("Value").Value
        End Get
        Set(value As String)
            Me.Property("Value").Value = value
        End Set
    End Property


    ''' <summary>
    ''' Quotes are placed around Value with no escaping. So a base name of String with Value "-"
    ''' gives String "-", and an empty Value gives String "".
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return String.Format("{0} ""{1}""", MyBase.DisplayName, Me.Value)
        End Get
    End Property
End Class

End Namespace
