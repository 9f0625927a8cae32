' Defines the profile sections that hold custom actions, their steps and references to them, each
' backed by an XML element in the cw namespace that CreateElement builds, mostly with a fresh Guid
' Id. Typed values are read and written through TypedProperty, keyed by the property name.
' ParseLegacyData reshapes older profiles. Steps held in action containers nested under other
' sections are moved into a new CustomActionSection under the root's CustomActions section. Where
' the old parent has a references container, a CustomActionReferenceSection is added so the old
' place still points at the moved steps. MakeIndependentActionSection is rebuilt as a
' MakeIndependentModeSection under the root's Modes and then removes itself.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class CustomActionsSection
  Inherits BuiltinProfileSection

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New() 'This constructor is used for deserialization
  End Sub

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return "Custom Actions"
    End Get
  End Property

  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData()

    ' A CustomActions section whose parent is not the RootSection is not the global one. Its
    ' children stay where they are, but each child's CreatedByFeature.TargetRef is pointed at the
    ' Id of the root's CustomActions section.
    If TypeOf (Me.Parent) IsNot RootSection Then
      ' We did call CustomActions from an UDS child section that is not root's child section anymore.
      ' This is now a global custom action section.
      Dim globalCustomAction = Me.RootSection.CustomActions

      ' The children are copied to an array, so the loop walks a fixed snapshot.
      Dim allChildren = Me.Children.ToArray
      For Each c In allChildren
        c.CreatedByFeature.TargetRef = globalCustomAction.Id
      Next

    End If
  End Sub

  Protected Overrides Function CreateElement() As XElement
    ' The Guid Id lets other sections target this section, as the TargetRef rewrite above does.
    Return <cw:CustomActions Id=<%= Guid.NewGuid().ToString %>/>
  End Function
End Class

''' <summary>
''' Adds only constructors; all parsing and element creation come from CustomActionsSection.
''' </summary>
Public Class GlobalCustomActionsSection
  Inherits CustomActionsSection

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New() 'This constructor is used for deserialization
  End Sub
End Class

''' <summary>
''' Legacy container of action steps under a user-defined feature or mode; its ParseLegacyData moves
''' those steps into the global custom actions.
''' </summary>
<LocalizeContextMenuBy(GetType(CustomActionSectionBase))>
Public Class BuiltinCustomActionSection
  Inherits BuiltinProfileSection

  Friend Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New() 'This constructor is used for deserialization
  End Sub

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return "Custom Actions"
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    ' Unlike the other elements in this file, this element gets no Id attribute.
    Return <cw:CustomActions/>
  End Function

  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData()

    ' An empty legacy container has nothing to migrate, so no CustomActionSection is created and
    ' no reference is added.
    If Me.Children.Count = 0 Then Return

    'Create a new CustomAction below global Actions
    Dim customAction = Me.RootSection.CustomActions.AddChild(Of CustomActionSection)()
    ' The migrated action is kept out of the context menu.
    customAction.ShowInContextMenu = False

    'Name it as the container (UDF or Mode)
    Dim parentContainer = Parent
    ' For example, a parent whose DisplayName is "Mode A" produces an action named "Custom actions
    ' for Mode A".
    customAction.Name = $"Custom actions for {parentContainer.DisplayName}"

    'Move all action's children to this new CustomAction
    Dim actionSteps = Me.Children.ToArray
    For Each s In actionSteps
      s.MoveTo(customAction)
    Next

    'Try to create a custom action reference toward this customAction
    'First, find a classification to use with this reference
    Dim currentMode = Me.FindParent(Of ModeSection)
    ' Outside a ModeSection, currentMode is Nothing, so ?. leaves classifications as Nothing and
    ' the reference below gets no Classification.
    Dim classifications = currentMode?.GetClassifications
    Dim references = Me.Parent.FindChildren(Of CustomActionReferencesSectionBase)()
    ' Only the first references container of the parent receives the new reference. If the parent
    ' has none, the steps are still moved, but nothing refers to the new action.
    If references.Count > 0 Then
      Dim customActionRef = references.First.AddChild(Of CustomActionReferenceSection)()
      customActionRef.CustomAction = customAction
      If classifications IsNot Nothing Then customActionRef.Classification = classifications.UnclassifiedClassification
    End If


  End Sub

End Class

'Do not set CustomActionReferencesSection parent TypeConstraint
'As this could be used by Make Independent mode as well.
Public Class CustomActionReferenceSectionBase
  Inherits UserDefinedProfileSection

  Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Protected Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Protected Sub New() 'This constructor is used for deserialization
  End Sub

  ''' <summary>
  ''' Stored as a section reference through TypedProperty under the name "CustomAction";
  ''' Classification below works the same way.
  ''' </summary>
  <IsProfileSectionReference>
  <PropertyCategory("Behavior")>
  Public Property CustomAction As CustomActionSection
    Get
      Return TypedProperty(Of CustomActionSection)(NameOf(CustomAction)).TypedValue
    End Get
    Set(value As CustomActionSection)
      TypedProperty(Of CustomActionSection)(NameOf(CustomAction)).TypedValue = value
    End Set
  End Property

  <IsProfileSectionReference>
  <PropertyCategory("Behavior")>
  Public Property Classification As ClassificationSectionBase
    Get
      Return TypedProperty(Of ClassificationSectionBase)(NameOf(Classification)).TypedValue
    End Get
    Set(value As ClassificationSectionBase)
      TypedProperty(Of ClassificationSectionBase)(NameOf(Classification)).TypedValue = value
    End Set
  End Property

End Class

''' <summary>
''' Instances may only be placed under a CustomActionReferencesSectionBase container.
''' </summary>
<ParentSectionType(GetType(CustomActionReferencesSectionBase))>
Public Class CustomActionReferenceSection
  Inherits CustomActionReferenceSectionBase

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New() 'This constructor is used for deserialization
  End Sub

  ''' <summary>
  ''' Built with no parent. SetRoot attaches the root directly, so RootSection, and with it
  ''' GetPotentialValuesFor, still works.
  ''' </summary>
  Public Sub New(root As RootSection)
    MyBase.New(root, Nothing)
    SetRoot(root)
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:CustomActionReference Id=<%= Guid.NewGuid().ToString %>/>
  End Function

  Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
    If prop.PropertyInfo.Name = NameOf(CustomAction) Then
      Dim parentRoot As RootSection = Me.RootSection
      ' Without a root there are no global actions to offer, so the list is empty.
      If parentRoot Is Nothing Then Return {}
      ' The one-element array (upper bound 0) holds a single Nothing, so "no action" is the first
      ' choice. For example, with two global actions A and B the list is Nothing, A, B.
      Return (New CustomActionSection(0) {}).Concat(parentRoot.CustomActions.FindChildren(Of CustomActionSection))
    Else
      Return MyBase.GetPotentialValuesFor(prop)
    End If
  End Function

  Public Overrides ReadOnly Property SupportsCommandLineApplication As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property CommandLineApplicationCommand As String
    Get
      Return "CustomAction"
    End Get
  End Property

  ''' <summary>
  ''' The base arguments are extended with the quoted Id. For example, Id abc adds ("-action",
  ''' "\"abc\"").
  ''' </summary>
  Public Overrides Function GetCommandLineArguments(variantName As String) As IEnumerable(Of (String, String))
    Dim result = MyBase.GetCommandLineArguments(variantName)
    result = result.Append(("-action", $"""{Id}"""))

    ' String.Contains is case-sensitive, and variantName must not be Nothing. Only variants whose
    ' name contains "ForSpecificDocument" get the extra -document pair with its fixed path.
    If variantName.Contains("ForSpecificDocument") Then
      result = result.Append(("-document", """\\path\to\document.SLDPRT"""))
    End If

    Return result
  End Function

End Class

''' <summary>
''' A named action whose settings decide whether changes are applied and whether it appears in the
''' context menu.
''' </summary>
Public Class CustomActionSection
  Inherits CustomActionSectionBase

  Public Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  <IsEditableProperty>
  <PropertyCategory("Behavior")>
  Public Property ApplyChanges As Boolean
    Get
      Return TypedProperty(Of Boolean)(NameOf(ApplyChanges)).TypedValue
    End Get
    Set(value As Boolean)
      TypedProperty(Of Boolean)(NameOf(ApplyChanges)).TypedValue = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Behavior")>
  Public Property ShowInContextMenu As Boolean
    Get
      Return TypedProperty(Of Boolean)(NameOf(ShowInContextMenu)).TypedValue
    End Get
    Set(value As Boolean)
      TypedProperty(Of Boolean)(NameOf(ShowInContextMenu)).TypedValue = value
    End Set
  End Property

  Public Overrides ReadOnly Property DisplayName As String
    Get
      ' An empty or Nothing Name falls back to the base DisplayName.
      If String.IsNullOrEmpty(Name) Then Return MyBase.DisplayName
      Return Name
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    Return <cw:CustomAction Id=<%= Guid.NewGuid().ToString %>/>
  End Function

  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData()

    ' A legacy element with no ShowInContextMenu attribute defaults to showing the action; an
    ' attribute that is present, including one set to False, is left as is.
    If Me.Element.Attribute("ShowInContextMenu") Is Nothing Then
      Me.ShowInContextMenu = True
    End If
  End Sub

End Class

''' <summary>
''' Exists only to convert old profiles: ParseLegacyData replaces it with a
''' MakeIndependentModeSection and removes it.
''' </summary>
<CanBeCreatedByUser(False)>
Public Class MakeIndependentActionSection
  Inherits CustomActionSectionBase

  Public Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  <IsEditableProperty>
  <PropertyCategory("Behavior")>
  Public Property ShowSaveAsDialog As Boolean
    Get
      Return TypedProperty(Of Boolean)(NameOf(ShowSaveAsDialog)).TypedValue
    End Get
    Set(value As Boolean)
      TypedProperty(Of Boolean)(NameOf(ShowSaveAsDialog)).TypedValue = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Behavior")>
  Public Property EnableMultiSelection As Boolean
    Get
      Return TypedProperty(Of Boolean)("EnableMultiSelection").TypedValue
    End Get
    Set(value As Boolean)
      TypedProperty(Of Boolean)("EnableMultiSelection").TypedValue = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Behavior")>
  Public Property MultiSelectionMode As MakeIndependentMultiSelectionMode
    Get
      Return TypedProperty(Of MakeIndependentMultiSelectionMode)("MultiSelectionMode").TypedValue
    End Get
    Set(value As MakeIndependentMultiSelectionMode)
      TypedProperty(Of MakeIndependentMultiSelectionMode)("MultiSelectionMode").TypedValue = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Behavior")>
  Public Property TargetDirectorySource As MakeIndependentTargetDirectorySource
    Get
      Return TypedProperty(Of MakeIndependentTargetDirectorySource)("TargetDirectorySource").TypedValue
    End Get
    Set(value As MakeIndependentTargetDirectorySource)
      TypedProperty(Of MakeIndependentTargetDirectorySource)("TargetDirectorySource").TypedValue = value
    End Set
  End Property

  Public Overrides ReadOnly Property DisplayName As String
    Get
      If String.IsNullOrEmpty(Name) Then Return MyBase.DisplayName
      Return Name
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    Return <cw:MakeIndependentAction Id=<%= Guid.NewGuid().ToString %>/>
  End Function

  Protected Overrides Sub ParseLegacyData()

    Dim customAction As CustomActionSection = Nothing
    ' A CustomActionSection is made only when there are children, and only CustomActionStepSection
    ' children move into it. With no children, customAction stays Nothing and the reference below
    ' points at nothing.
    If Me.Children.Count > 0 Then
      'Create a new CustomAction below global Actions
      customAction = Me.RootSection.CustomActions.AddChild(Of CustomActionSection)()
      customAction.Name = $"Custom actions for {Name}"

      'Move all action's children to this new CustomAction
      Dim actionSteps = Me.Children.ToArray
      For Each s In actionSteps
        If TypeOf s Is CustomActionStepSection Then
          s.MoveTo(customAction)
        End If
      Next

    End If

    'Recreate a new ModeSection sub section of Units,Modes
    Dim modeActions = Me.FindParent(Of UserDefinedModeSection)
    Dim modeAction = Me.RootSection.Modes.AddChild(Of MakeIndependentModeSection)()
    ' Called before OnApply is used below.
    modeAction.CreateChildren()

    'Rename CA with new name
    modeAction.Name = Name
    ' Copies each make-independent setting across unchanged, so the new mode behaves like the old
    ' action.
    modeAction.ShowSaveAsDialog = ShowSaveAsDialog
    modeAction.EnableMultiSelection = EnableMultiSelection
    modeAction.MultiSelectionMode = MultiSelectionMode
    modeAction.TargetDirectorySource = TargetDirectorySource

    'Apply the classifications of where the action was used
    modeAction.Classifications = modeActions.Classifications

    'Create an "On Apply" reference to customAction
    Dim customActionRef = modeAction.OnApply.AddChild(Of CustomActionReferenceSection)()
    customActionRef.CustomAction = customAction

    'Move all children that are not action typed children, like FilesCopy
    Dim generalChildren = Me.FindChildren(Of OverrideFileNameSection)().ToArray
    For Each c In generalChildren
      c.MoveTo(modeAction)
    Next


    ' Any child left over, meaning neither a step nor an OverrideFileNameSection, aborts the
    ' migration before Remove. The mode and action already created are not undone.
    If Me.Children.Count > 0 Then
      Throw New InvalidOperationException($"Parsing legacy data for {Name} failed.")
    End If

    ' Removal comes last, once every child has been moved out.
    Me.Remove()

  End Sub
End Class

Public Class ActivityActionStepSection
  Inherits CustomActionStepSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  <IsActivityReference("OnCommand")>
  <PropertyCategory("GeneralProperties")>
  Public Property Activity As ActivitySection
    Get
      Return TypedProperty(Of ActivitySection)(NameOf(Activity)).TypedValue
    End Get
    Set(value As ActivitySection)
      TypedProperty(Of ActivitySection)(NameOf(Activity)).TypedValue = value
    End Set
  End Property

  Protected Overrides Function CreateElement() As XElement
    Return <cw:ActivityActionStep Id=<%= Guid.NewGuid().ToString %>/>
  End Function

  ''' <summary>
  ''' Shows "(???)" while no activity is set; the step display names below follow the same pattern.
  ''' </summary>
  Public Overrides ReadOnly Property DisplayName As String
    Get
      Dim currentActivity = Me.Activity
      If currentActivity Is Nothing Then
        Return $"Run activity (???)"
      Else
        Return $"Run activity {currentActivity.DisplayName}"
      End If
    End Get
  End Property
End Class

Public Class ClearVariableValueActionStepSection
  Inherits VariableActionStepSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:ClearVariableValueActionStep Id=<%= Guid.NewGuid().ToString %>/>
  End Function

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Dim currentVariable = Me.Variable
      If currentVariable Is Nothing Then
        Return $"Clear variable (???)"
      Else
        Return $"Clear variable {currentVariable.DisplayName}"
      End If
    End Get
  End Property
End Class

Public Class ApplyDefaultValueActionStepSection
  Inherits VariableActionStepSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:ApplyDefaultValueActionStep Id=<%= Guid.NewGuid().ToString %>/>
  End Function

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Dim currentVariable = Me.Variable
      If currentVariable Is Nothing Then
        Return $"Apply default value to variable (???)"
      Else
        Return $"Apply default value to variable {currentVariable.DisplayName}"
      End If
    End Get
  End Property
End Class

Friend Class StoreVariableValueActionStepSection
  Inherits VariableActionStepSection

  Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)

  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
  End Sub

  ''' <summary>
  ''' Builds a store step from a copy step and keeps the source's Id and Variable, so the new step
  ''' carries the same identity. Element comes from the implicit base constructor.
  ''' </summary>
  Public Sub New(source As CopyVariableValueActionStepSection)
    Me.Element.@Id = source.Id
    Me.Variable = source.Variable
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:StoreVariableValueActionStep Id=<%= Guid.NewGuid().ToString %>/>
  End Function

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Dim currentVariable = Me.Variable
      If currentVariable Is Nothing Then
        Return $"Store variable (???) value"
      Else
        Return $"Store variable {currentVariable.DisplayName} value"
      End If
    End Get
  End Property
End Class

End Namespace
