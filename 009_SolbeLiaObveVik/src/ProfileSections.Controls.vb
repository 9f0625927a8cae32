' Defines three profile sections for controls: a number-sequence input, a command button, and a
' default value attached to a classification. Each section wraps an XML element, and CreateElement
' supplies a new element with a fresh GUID Id. Properties read and write named entries through
' Property or TypedProperty rather than fields. The ParseLegacyData overrides add repair steps
' around base parsing. The button runs its repair after base parsing and asks the root's
' classifications to fix a reference that is set but unresolved. The default value runs its repair
' before base parsing and points its creating feature's ParentRef at the parent classification's
' default-values section. ClassificationDefaultValueSection reads its value kind from the first
' child element in CreateChildren.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
  ''' <summary>
  ''' A VariableInputSection whose new element is a NumberSequenceControl with NewNumberTitle preset
  ''' to "New".
  ''' </summary>
  Public Class NumberSequenceSection
    Inherits VariableInputSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New()
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
      ' Guid.NewGuid gives each newly created element its own Id, so two new sections do not share
      ' one.
      Return <cw:NumberSequenceControl Id=<%= Guid.NewGuid().ToString() %> NewNumberTitle="New"/>
    End Function

  End Class

  ''' <summary>This represents a command button along with a <see cref="CustomActionSection"/></summary>
  Public Class CommandButtonSection
    Inherits UserInterfaceElementSection
    Implements IClassificationReferringSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub


    ''' <summary>
    ''' Marks command buttons as user-defined sections rather than built-in ones.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>Gets or sets the display text for this button</summary>
    ''' <value>The button text</value>
    ''' <returns>The button text</returns>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Header As String
      Get
        Return Me.Property("Header").Value
      End Get
      Set(value As String)
        ' The setter compares first, so assigning the current header leaves the stored property
        ' untouched and only a real change is written.
        If value <> Me.Property("Header").Value Then
          Me.Property("Header").Value = value
        End If
      End Set
    End Property

    ''' <summary>Classification to be used for this command's button</summary>
    <IsProfileSectionReference(GetType(ClassificationSectionBase))>
    <PropertyCategory("Behavior")>
    Public Property Classification As ClassificationSectionBase Implements IClassificationReferringSection.Classification
      Get
        ' Classification and ClassificationRef both go through the property named
        ' "Classification": this one returns the resolved section, and ClassificationRef returns
        ' the raw reference string.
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

    ''' <summary>This is an optional custom action to be performed</summary>
    <PropertyCategory("Behavior")>
    Public Property CustomAction As CustomActionSection
      Get
        Return Me.TypedProperty(Of CustomActionSection)("CustomAction").TypedValue
      End Get
      Set(value As CustomActionSection)
        Me.TypedProperty(Of CustomActionSection)("CustomAction").TypedValue = value
      End Set
    End Property

    ''' <summary>This is an <see cref="ActivitySection"/> to perform rather than the <see cref="CustomAction"/> macro</summary>
    <IsActivityReference("OnCommand")>
    <PropertyCategory("Behavior")>
    Public Property Activity As ActivitySection
      Get
        ' IsActivityReference("OnCommand") ties this property to activities, which the summary
        ' says run in place of the custom action.
        Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
      End Get
      Set(value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property MacroFileName As String
      Get
        Return Me.TypedProperty(Of String)("MacroFileName").TypedValue
      End Get
      Set(value As String)
        Me.TypedProperty(Of String)("MacroFileName").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property MacroModuleName As String
      Get
        Return Me.TypedProperty(Of String)("MacroModuleName").TypedValue
      End Get
      Set(value As String)
        Me.TypedProperty(Of String)("MacroModuleName").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property MacroMethodName As String
      Get
        Return Me.TypedProperty(Of String)("MacroMethodName").TypedValue
      End Get
      Set(value As String)
        Me.TypedProperty(Of String)("MacroMethodName").TypedValue = value
      End Set
    End Property


    Protected Overrides Function CreateElement() As XElement
      Return <cw:CommandButton Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    ''' <summary>
    ''' Returns "?" when the parent is not a GroupBoxSection, for example when there is no parent or
    ''' the parent is another container type.
    ''' </summary>
    Public ReadOnly Property GroupBoxHeader() As String
      Get
        Dim gs = TryCast(Me.Parent, GroupBoxSection)
        If gs Is Nothing Then
          Return "?"
        End If
        Return gs.Header
      End Get
    End Property


    Protected Overrides Sub ParseLegacyData()
      MyBase.ParseLegacyData()
      ' Repair is attempted only when a reference string exists but does not resolve to a section;
      ' an empty ClassificationRef means none was set, so nothing is fixed. Base parsing runs
      ' first so both values are loaded before the check.
      If Me.Classification Is Nothing AndAlso Not String.IsNullOrEmpty(Me.ClassificationRef) Then
        Me.RootSection.Classifications.TryFixBrokenClassification(Me)
      End If
    End Sub


  End Class


  Public Class ClassificationDefaultValueSection
    Inherits DefaultValueBaseSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Protected Sub New(e As XElement)
      MyBase.New(e)
    End Sub
    Protected Sub New()
    End Sub

    Public Overrides Sub CreateChildren()
      MyBase.CreateChildren()
      ' Uses the first child element as the value definition; CreateElement seeds a
      ' TextDefaultValue so new sections have one, while an element with no children makes
      ' Enumerable.First throw InvalidOperationException.
      _defaultValueType = DefaultValueType.Parse(Me, Me.Element.Elements().First)
    End Sub

    <IsProfileSectionReference>
    <PropertyCategory("GeneralProperties")>
    Public Property ClassificationVariable As ClassificationVariableSection
      Get
        Return Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue
      End Get
      Set(value As ClassificationVariableSection)
        Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue = value
      End Set
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("GeneralProperties")>
    Public Property Variable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' For the Variable property, the offered choices are the variables that the nearest enclosing
    ''' ClassificationSectionBase resolves; other properties use the base list.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      If prop.PropertyInfo.Name = "Variable" Then
        Return Me.FindParent(Of ClassificationSectionBase)().ResolveReferencedVariables()
      End If
      Return MyBase.GetPotentialValuesFor(prop)
    End Function

    Public Overrides ReadOnly Property DisplayName As String
      Get
        ' Until CreateChildren has parsed the value type, the display name is "Undefined".
        If _defaultValueType Is Nothing Then
          Return "Undefined"
        End If
        Return _defaultValueType.DisplayName
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim el As XElement = <var:ClassificationDefaultValue Id=<%= Guid.NewGuid().ToString() %>>
                             <var:TextDefaultValue Value=""/>
                           </var:ClassificationDefaultValue>
      Return el
    End Function

    ''' <summary>
    ''' A directly set Variable takes precedence; otherwise the variable comes from
    ''' ClassificationVariable, and Nothing is returned when neither is set.
    ''' </summary>
    Public Overrides Function GetVariable() As VariableSection
      If Me.Variable IsNot Nothing Then
        Return Me.Variable
      End If
      If Me.ClassificationVariable IsNot Nothing Then
        Return Me.ClassificationVariable.Variable
      End If
      Return Nothing
    End Function

    Protected Overrides Sub ParseLegacyData()
      ' Runs before base parsing so the creating feature's ParentRef already names the
      ' classification's default-values section; nothing changes when the parent is not a
      ' classification or no feature created this section.
      If TypeOf Me.Parent Is ClassificationSectionBase Then
        Dim fid = DirectCast(Me.Parent, ClassificationSectionBase).ClassificationDefaultValues.Id
        Dim feature = Me.CreatedByFeature
        If feature IsNot Nothing Then
          feature.ParentRef = fid
        End If
      End If
      MyBase.ParseLegacyData()
    End Sub

  End Class
End Namespace
