Imports System.ComponentModel
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik

''' <summary>
''' Builtin section that holds the features of the profile.
''' </summary>
Public Class FeaturesSection
  Inherits AttachedXmlElementSection

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
    MyBase.New
  End Sub

  ''' <summary>
  ''' Always True for this section.
  ''' </summary>
  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return True
    End Get
  End Property

  Protected Overrides ReadOnly Property Index As Integer
    Get
      Return 8
    End Get
  End Property

  Public Overrides Sub CreateChildren()
    ' Children come from the profile's Features element reached through RootSection, not from this
    ' section's own Element.
    For Each featureElement As XElement In RootSection.Profile.Features.Elements()
      ' Matching is on the local name only, so the element's namespace is ignored. An element
      ' whose name is not listed is skipped without error and gets no child section.
      Select Case featureElement.Name.LocalName
        Case "Feature"
          AddChild(New UserDefinedFeatureSection(featureElement), Nothing)
        Case "CreateSectionFeature"
          AddChild(New CreateSectionFeatureSection(featureElement), Nothing)
        Case "FileBasedFeature"
          AddChild(New FileBasedFeatureSection(featureElement), Nothing)
        Case "BuiltinFeature"
          AddChild(New BuiltinFeatureSection(featureElement), Nothing)
        Case "SetActivityArgumentFeature"
          AddChild(New ActivityArgumentSection(featureElement), Nothing)
        Case "SetSectionPropertyFeature"
          AddChild(New FeatureSettingSection(featureElement), Nothing)
      End Select
    Next

    ' The base CreateChildren runs after every feature child has been added.
    MyBase.CreateChildren()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Dim e As XElement = <cw:Features xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
    Return e
  End Function
End Class

#Region "Path Related Elements"

''' <summary>
''' Builtin section that holds the directory name definitions.
''' </summary>
Public Class DirectoryNamesSection
  Inherits BuiltinProfileSection

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
    MyBase.New
  End Sub

  Protected Overrides Sub ParseLegacyData()
    ' Only DirectoryNameDefinition children in the FileNames 1.2.0 namespace are matched. An
    ' element with the same local name in any other namespace is not picked up.
    Dim directoryNameName As XName = XNamespace.Get("http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd").GetName("DirectoryNameDefinition")

    ' Detach this element from its parent before reading its definitions. The guard is needed
    ' because XNode.Remove throws InvalidOperationException when the node has no parent, as
    ' happens for a section built without one.
    If Element.Parent IsNot Nothing Then Element.Remove()

    ParseLegacyData(Of DirectoryNameDefinitionSection)(Element.Elements(directoryNameName),
                                                       "DirectoryName Definitions",
                                                       Nothing)

    ' The base parsing runs only after the directory name definitions have been parsed from the
    ' element.
    MyBase.ParseLegacyData()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    'Please note that we are creating the legacy format here
    Dim e As XElement = <fn:DirectoryNameDefinitions xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    Return e
  End Function
End Class

#End Region

#Region "Filename Section Related Elements"

''' <summary>
''' <see cref="FilenameDefinitionElementSection"/> that represents the value of the parent.
''' </summary>
Public Class ParentValueSection
  Inherits FilenameDefinitionElementSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  ''' <summary>
  ''' This constructor is used to parse the section in the same way as it will be saved.
  ''' This is used to create the <see cref="SerializedProfileSection"/> for the section.
  ''' </summary>
  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  ''' <summary>
  ''' This constructor is used to create a temporary <see cref="ProfileSection"/> without having to have the <see cref="SerializedProfileSection"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New
  End Sub

  Protected Overrides Function CreateElement() As XElement
    ' Each call makes a new Guid, so every newly created element gets a distinct Id. Calling this
    ' twice never gives two elements with the same Id.
    Dim e As XElement = <fn:ParentValue Id=<%= Guid.NewGuid.ToString %> xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    Return e
  End Function
End Class

''' <summary>
''' <see cref="FilenameDefinitionElementSection"/> that represents a page name.
''' </summary>
Public Class PageNameSection
  Inherits FilenameDefinitionElementSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  ''' <summary>
  ''' This constructor is used to parse the section in the same way as it will be saved.
  ''' This is used to create the <see cref="SerializedProfileSection"/> for the section.
  ''' </summary>
  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  ''' <summary>
  ''' This constructor is used to create a temporary <see cref="ProfileSection"/> without having to have the <see cref="SerializedProfileSection"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New
  End Sub

  <IsEditableProperty, Category("Behavior")>
  Public Property ExcludeIfOnlyOnePage As Boolean
    Get
      ' The key string is separate from the property name. Renaming the property does not rename
      ' the key, so the string must stay the same in both the getter and the setter.
      ' PageNumberSection uses the same key.
      Return TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue
    End Get
    Set(value As Boolean)
      TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue = value
    End Set
  End Property

  Protected Overrides Function CreateElement() As XElement
    Dim e As XElement = <fn:PageName Id=<%= Guid.NewGuid.ToString %> xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    Return e
  End Function
End Class

''' <summary>
''' <see cref="FilenameDefinitionElementSection"/> that represents a page number.
''' </summary>
Public Class PageNumberSection
  Inherits FilenameDefinitionElementSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  ''' <summary>
  ''' This constructor is used to parse the section in the same way as it will be saved.
  ''' This is used to create the <see cref="SerializedProfileSection"/> for the section.
  ''' </summary>
  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  ''' <summary>
  ''' This constructor is used to create a temporary <see cref="ProfileSection"/> without having to have the <see cref="SerializedProfileSection"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New
  End Sub

  <IsEditableProperty, Category("Behavior")>
  Public Property ExcludeIfOnlyOnePage As Boolean
    Get
      ' Same key string as in PageNameSection. It must match in both the getter and the setter.
      Return TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue
    End Get
    Set(value As Boolean)
      TypedProperty(Of Boolean)("ExcludeIfOnlyOnePage").TypedValue = value
    End Set
  End Property

  Protected Overrides Function CreateElement() As XElement
    Dim e As XElement = <fn:PageNumber Id=<%= Guid.NewGuid.ToString %> xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    Return e
  End Function
End Class

''' <summary>
''' <see cref="FilenameDefinitionElementSection"/> that represents the original filename (without any changes).
''' </summary>
Public Class OriginalValueSection
  Inherits FilenameDefinitionElementSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  ''' <summary>
  ''' This constructor is used to parse the section in the same way as it will be saved.
  ''' This is used to create the <see cref="SerializedProfileSection"/> for the section.
  ''' </summary>
  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  ''' <summary>
  ''' This constructor is used to create a temporary <see cref="ProfileSection"/> without having to have the <see cref="SerializedProfileSection"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Dim e As XElement = <fn:OriginalValue Id=<%= Guid.NewGuid.ToString %> xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    Return e
  End Function
End Class

''' <summary>
''' <see cref="FilenameDefinitionElementSection"/> that represents a <see cref="VariableSection"/>.
''' </summary>
Public Class VariableValueSection
  Inherits FilenameDefinitionElementSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  ''' <summary>
  ''' This constructor is used to parse the section in the same way as it will be saved.
  ''' This is used to create the <see cref="SerializedProfileSection"/> for the section.
  ''' </summary>
  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  ''' <summary>
  ''' This constructor is used to create a temporary <see cref="ProfileSection"/> without having to have the <see cref="SerializedProfileSection"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Dim e As XElement = <fn:Parameter Id=<%= Guid.NewGuid.ToString %>
                          ParameterRef=<%= String.Empty %>
                          UseParentValueWhenEmpty=<%= False.ToString(System.Globalization.CultureInfo.InvariantCulture) %>
                          xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    Return e
  End Function

  <IsProfileSectionReference, Category("GeneralProperties")>
  Public Property Parameter As VariableSection
    Get
      ' The lookup key is "Parameter", which differs from the ParameterRef attribute written by
      ' CreateElement. Keep this string unchanged in both the getter and the setter.
      Return TypedProperty(Of VariableSection)("Parameter").TypedValue
    End Get
    Set(value As VariableSection)
      TypedProperty(Of VariableSection)("Parameter").TypedValue = value
    End Set
  End Property

  <IsEditableProperty, Category("GeneralProperties")>
  Public Property UseParentValueWhenEmpty As Boolean
    Get
      Return TypedProperty(Of Boolean)("UseParentValueWhenEmpty").TypedValue
    End Get
    Set(value As Boolean)
      ' Writes the string form directly rather than through the typed property. The invariant
      ' culture keeps the stored text the same on every machine, and matches the value written by
      ' CreateElement.
      Me.[Property]("UseParentValueWhenEmpty").Value = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Set
  End Property

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Dim variableName As String = "?"
      Dim section As VariableSection = Me.Parameter
      ' Falls back to "?" when no variable is assigned, so the display name can still be built.
      If (section IsNot Nothing) Then
        variableName = section.Name
      End If

      ' If the base display name is X and the variable is named Width, this gives X "Width". With
      ' no variable set it gives X "?".
      Return String.Format("{0} ""{1}""", MyBase.DisplayName, variableName)
    End Get
  End Property
End Class

''' <summary>
''' <see cref="FilenameDefinitionElementSection"/> that represents the root path of a <see cref="SolbeLia.ObveVik.EpdmVaultSection"/>.
''' </summary>
Public Class VaultRootSection
  Inherits FilenameDefinitionElementSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  ''' <summary>
  ''' This constructor is used to parse the section in the same way as it will be saved.
  ''' This is used to create the <see cref="SerializedProfileSection"/> for the section.
  ''' </summary>
  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  ''' <summary>
  ''' This constructor is used to create a temporary <see cref="ProfileSection"/> without having to have the <see cref="SerializedProfileSection"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Dim e As XElement = <fn:VaultRoot Id=<%= Guid.NewGuid.ToString %>
                          VaultRef=<%= String.Empty %>
                          xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    Return e
  End Function

  <IsProfileSectionReference, Category("GeneralProperties")>
  Public Property Vault As EpdmVaultSection
    Get
      ' The lookup key is "Vault", which differs from the VaultRef attribute written by
      ' CreateElement. Keep this string unchanged in both the getter and the setter.
      Return TypedProperty(Of EpdmVaultSection)("Vault").TypedValue
    End Get
    Set(value As EpdmVaultSection)
      TypedProperty(Of EpdmVaultSection)("Vault").TypedValue = value
    End Set
  End Property

  ''' <summary>
  ''' Unlike VariableValueSection, this does not include the base display name. It returns only the
  ''' vault's name, or "?" when no vault is set.
  ''' </summary>
  Public Overrides ReadOnly Property DisplayName As String
    Get
      Dim vaultSection As EpdmVaultSection = Me.Vault
      If (vaultSection Is Nothing) Then
        Return "?"
      Else
        Return vaultSection.Name
      End If
    End Get
  End Property
End Class
#End Region
End Namespace
