' Defines abstract profile sections for modes, Excel target ranges and table item definitions.
' Each property is a named entry, read and written through the base section's Property(...).Value
' or TypedProperty(Of T)(...).TypedValue. ModeSection supplies name, description and icon;
' UserDefinedVisibilityModeSection decides per document type whether a mode applies;
' BatchProcessModeSection adds profiles and classifications. Each ParseLegacyData override calls
' the base first and then moves old data into current properties. TableItemDefinitionSectionBase
' gathers assignment definitions along its inheritance chain.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
Public MustInherit Class ModeSection
    Inherits UserDefinedProfileSection

    Public MustOverride Property ShowTableViewsByDefault As Boolean

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' After the base has built the section from e, any UserInterfaceRef attribute is removed from
    ''' e itself, so the caller's element is changed in place.
    ''' </summary>
    Protected Sub New(e As XElement)
        MyBase.New(e)

        Dim uiRef = e.Attribute("UserInterfaceRef")
        If uiRef IsNot Nothing Then
            uiRef.Remove()
        End If
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Defaults to the local name of the section's XML element, so a mode stored as element X
    ''' reports X unless a subclass overrides this.
    ''' </summary>
    Public Overridable ReadOnly Property ModeName As String
        Get
            Return Me.Element.Name.LocalName
        End Get
    End Property

    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property Name As String
        Get
            Return Me.Property("Name").Value
        End Get
        Set(value As String)
            Me.Property("Name").Value = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property Description As String
        Get
            Return Me.Property("Description").Value
        End Get
        Set(value As String)
            Me.Property("Description").Value = value
        End Set
    End Property

    ''' <summary>
    ''' The values offered for Icon in choices come from GetPotentialValuesFor below.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property Icon As ModeIcon
        Get
            Return Me.TypedProperty(Of ModeIcon)("Icon").TypedValue
        End Get
        Set(value As ModeIcon)
            Me.TypedProperty(Of ModeIcon)("Icon").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Base rule: a mode applies to every document type and also to Nothing.
    ''' UserDefinedVisibilityModeSection narrows this with its Visible* flags.
    ''' </summary>
    Public Overridable Function IsValidFor(documentType As DocumentType?) As Boolean
        Return True
    End Function

    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()
    End Sub

    ''' <summary>
    ''' Base modes have no classifications. BatchProcessModeSection overrides this to return its
    ''' Classifications reference.
    ''' </summary>
    Public Overridable Function GetClassifications() As ClassificationsSection
        Return Nothing
    End Function

    ''' <summary>
    ''' For Icon, the choices are every ModeIcon value except ExportMode, so that icon cannot be
    ''' picked here. Any other property gets the base list unchanged.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Dim values = MyBase.GetPotentialValuesFor(prop)
        If prop.PropertyInfo.Name = "Icon" Then
            Return [Enum].GetValues(GetType(ModeIcon)) _
             .Cast(Of ModeIcon)() _
             .Except(New ModeIcon() _
             {
                ModeIcon.ExportMode
             }).ToList().Cast(Of Object)()
        Else
            Return values
        End If
    End Function
End Class

Public MustInherit Class UserDefinedVisibilityModeSection
    Inherits ModeSection


    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(e As XElement)
        MyBase.New(e)

        Dim uiRef = e.Attribute("UserInterfaceRef")
        If uiRef IsNot Nothing Then
            uiRef.Remove()
        End If
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Each Visible* flag is a Boolean entry that IsValidFor consults for exactly one document
    ''' case.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("Visibility")>
    Public Property VisibleInParts As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("VisibleInParts").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("VisibleInParts").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Visibility")>
    Public Property VisibleInAssemblies As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Visibility")>
    Public Property VisibleInDrawings As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Visibility")>
    Public Property VisibleInNoDocument As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing maps to VisibleInNoDocument, and Part, Assembly and Drawing map to their own flags.
    ''' Any other DocumentType value returns False. For example, Drawing with VisibleInDrawings
    ''' False is invalid even if every other flag is True.
    ''' </summary>
    Public Overrides Function IsValidFor(documentType As DocumentType?) As Boolean
        If Not documentType.HasValue Then
            Return VisibleInNoDocument
        ElseIf documentType = SolbeLia.Interfaces.Cad.DocumentType.Part Then
            Return VisibleInParts
        ElseIf documentType = SolbeLia.Interfaces.Cad.DocumentType.Assembly Then
            Return VisibleInAssemblies
        ElseIf documentType = SolbeLia.Interfaces.Cad.DocumentType.Drawing Then
            Return VisibleInDrawings
        Else
            Return False
        End If
    End Function
End Class

Public MustInherit Class BatchProcessModeSection
    Inherits UserDefinedVisibilityModeSection

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Fixed at False; assignments are discarded, so setting True has no effect.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            'Ignore
        End Set
    End Property

    ''' <summary>
    ''' The BatchModeProfileSection children found under this section.
    ''' </summary>
    Public ReadOnly Property Profiles As IEnumerable(Of BatchModeProfileSection)
        Get
            Return Me.FindChildren(Of BatchModeProfileSection)(Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Legacy link, hidden from the editor. ParseLegacyData copies its classifications into this
    ''' section and then clears the link.
    ''' </summary>
    <IsProfileSectionReference()>
    <HideInEditor()>
    <PropertyCategory("GeneralProperties")>
    Public Property BasedOnMode As PropertiesModeSection
        Get
            Return Me.TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue
        End Get
        Set(value As PropertiesModeSection)
            Me.TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue = value
        End Set
    End Property


    <IsProfileSectionReference()>
    <ComponentModel.Category("Behavior")>
    Public Property Classifications As ClassificationsSection
        Get
            Return Me.TypedProperty(Of ClassificationsSection)("Classifications").TypedValue
        End Get
        Set(value As ClassificationsSection)
            Me.TypedProperty(Of ClassificationsSection)("Classifications").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Hands the stored Classifications reference to callers of the ModeSection hook.
    ''' </summary>
    Public Overrides Function GetClassifications() As ClassificationsSection
        Return Classifications
    End Function

    ''' <summary>
    ''' The base parse runs first. If BasedOnMode is set, its Classifications are copied here and
    ''' the link is set to Nothing, so a second run finds no link and copies nothing.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()
        Dim basedOn = BasedOnMode
        If basedOn IsNot Nothing Then
            Classifications = basedOn.Classifications
            BasedOnMode = Nothing
        End If
    End Sub
End Class

''' <summary>
''' Holds RangeName, stored as a plain string entry; ExcelTargetRangeLinkedVariableSection adds a
''' Variable reference.
''' </summary>
Public MustInherit Class ExcelTargetRangeSection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property RangeName As String
        Get
            Return Me.Property("RangeName").Value
        End Get
        Set(value As String)
            Me.Property("RangeName").Value = value
        End Set
    End Property
End Class

Public MustInherit Class ExcelTargetRangeLinkedVariableSection
    Inherits ExcelTargetRangeSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reference to a VariableSection, kept as the typed entry "Variable".
    ''' </summary>
    <IsProfileSectionReference()>
    <PropertyCategory("Behavior")>
    Public Property Variable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(value As VariableSection)
            Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property
End Class

Public MustInherit Class TableItemDefinitionSectionBase
    Inherits UserDefinedProfileSection
    Implements IItemDefinition
    Implements IClassificationReferringSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property Name As String Implements IItemDefinition.Name
        Get
            Return Me.Property("Name").Value
        End Get
        Set(value As String)
            Me.Property("Name").Value = value
        End Set
    End Property

    Public Property Description As String Implements IItemDefinition.Description
        Get
            Return Me.Property("Description").Value
        End Get
        Set(value As String)
            Me.Property("Description").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Classification and ClassificationRef share the "Classification" entry. This property returns
    ''' the resolved section, while ClassificationRef returns the raw stored text; ParseLegacyData
    ''' treats a non-empty ref with a Nothing section as broken.
    ''' </summary>
    <IsProfileSectionReference()>
    <PropertyCategory("Behavior")>
    <Weight(-10)>
    Public Property Classification As ClassificationSectionBase Implements IClassificationReferringSection.Classification
        Get
            Return Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
        End Get
        Set(value As ClassificationSectionBase)
            Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
        End Set
    End Property

    Public Property ClassificationRef As String Implements IClassificationReferringSection.ClassificationRef
        Get
            Return Me.Property("Classification").Value
        End Get
        Set(value As String)
            Me.Property("Classification").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Filled on the first read of CachedAssignmentDefinitions and never reset. Later changes to
    ''' children or to the inheritance chain do not show through the cached property.
    ''' </summary>
    Private _cachedAssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)

    Public ReadOnly Property CachedAssignmentDefinitions() As IEnumerable(Of AssignVariableValueSection)
        Get
            If _cachedAssignmentDefinitions Is Nothing Then
                _cachedAssignmentDefinitions = Me.AssignmentDefinitions
            End If
            Return _cachedAssignmentDefinitions
        End Get
    End Property

    ''' <summary>
    ''' Walks from this section up InheritFromTableItemDefinition, collecting each level's
    ''' AssignVariableValueSection children. The walk stops at a section that is not a
    ''' TableItemDefinitionSection, at a Nothing parent, or at a repeat.
    ''' </summary>
    Public ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
        Get
            Dim current As TableItemDefinitionSectionBase = Me
            Dim existing As New List(Of TableItemDefinitionSectionBase)()
            Dim result As New List(Of AssignVariableValueSection)()
            Do
                ' Each level is reversed here so that the single reverse at the end restores every
                ' level's child order while putting ancestors first.
                Dim currentDefs = current.FindChildren(Of AssignVariableValueSection)().Reverse()
                result.AddRange(currentDefs)
                existing.Add(current)

                If TypeOf current Is TableItemDefinitionSection Then
                    Dim inheritFrom = DirectCast(current, TableItemDefinitionSection).InheritFromTableItemDefinition
                    ' existing records each section already visited. Meeting one again means the
                    ' chain loops back, and the walk stops instead of cycling forever.
                    If (existing.Contains(inheritFrom)) Then
                        Exit Do
                    End If
                    current = inheritFrom
                Else
                    Exit Do
                End If
            Loop While current IsNot Nothing

            ' Example: A inherits B, A has a1, a2 and B has b1, b2. The list is collected as a2,
            ' a1, b2, b1 and returned as b1, b2, a1, a2, so inherited definitions precede this
            ' section's own.
            Return Enumerable.Reverse(result)
        End Get
    End Property

    ''' <summary>
    ''' After the base parse, a classification stored as text that no longer resolves to a section
    ''' is passed to TryFixBrokenClassification on the root's Classifications.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()
        If Classification Is Nothing AndAlso Not String.IsNullOrEmpty(ClassificationRef) Then
            Me.RootSection.Classifications.TryFixBrokenClassification(Me)
        End If
    End Sub
End Class
End Namespace
