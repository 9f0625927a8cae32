' Defines five action steps that all derive from VariableActionStepSection. They cover copying one
' variable into another, setting a variable to literal text, filling a variable from a number
' generator, and two plain steps that apply or cancel changes. Each step creates its own
' cw-namespaced element with a fresh Guid Id and stores its settings by name on that element. Each
' DisplayName builds a readable summary and substitutes "(???)" for any referenced section that is
' not set, so a half-configured step can still be listed.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Copies from the inherited Variable, which the display text treats as the source, into
''' TargetVariable.
''' </summary>
Public Class CopyVariableValueActionStepSection
  Inherits VariableActionStepSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  <PropertyCategory("GeneralProperties")>
  <IsProfileSectionReference()>
  Public Property TargetVariable As VariableSection
    Get
      Return Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue
    End Get
    Set(value As VariableSection)
      Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsProfileSectionReference()>
  Public Property RunAsPostProcessStep As Boolean
    Get
      Return Me.TypedProperty(Of Boolean)("RunAsPostProcessStep").TypedValue
    End Get
    Set(value As Boolean)
      Me.TypedProperty(Of Boolean)("RunAsPostProcessStep").TypedValue = value
    End Set
  End Property

  Protected Overrides Function CreateElement() As XElement
    Return <cw:CopyVariableValueActionStep Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  Public Overrides ReadOnly Property DisplayName As String
    Get
      ' Each side falls back on its own. With no source set and a target shown as X, the text is
      ' "Copy variable (???) to X".
      Dim strVariable As String = "(???)"
      Dim sourceVariable = Me.Variable
      If sourceVariable IsNot Nothing Then strVariable = sourceVariable.DisplayName

      Dim strTarget = "(???)"
      Dim target = Me.TargetVariable
      If target IsNot Nothing Then strTarget = target.DisplayName

      Return String.Format("Copy variable {0} to {1}", strVariable, strTarget)
    End Get
  End Property

End Class

''' <summary>
''' Sets the inherited Variable to the literal text held in Value.
''' </summary>
Public Class SetVariableValueActionStepSection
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
    Return <cw:SetVariableValueActionStep Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  <PropertyCategory("GeneralProperties")>
  <IsEditableProperty()>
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
      Dim targetVariable = Me.Variable
      ' Only the variable name is replaced when it is missing; Value is still shown, e.g. "Set
      ' variable (???) value to 5". A Value of Nothing formats as empty text.
      If targetVariable Is Nothing Then Return String.Format("Set variable (???) value to {0}", Me.Value)
      Return String.Format("Set variable {0} value to {1}", targetVariable.DisplayName, Me.Value)
    End Get
  End Property
End Class

''' <summary>
''' Fills the inherited Variable with a new number taken from the referenced NumberGenerator.
''' </summary>
Public Class GetNextNumberCustomActionStepSection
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
    ' The element name is GetNextNumberActionStep, without the "Custom" in the class name, so
    ' saved profiles must be searched by this name.
    Return <cw:GetNextNumberActionStep Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  <IsProfileSectionReference()>
  Public Property NumberGenerator As NumberGeneratorSectionBase
    Get
      Return Me.TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue
    End Get
    Set(value As NumberGeneratorSectionBase)
      Me.TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue = value
    End Set
  End Property

  Public Overrides ReadOnly Property DisplayName As String
    Get
      ' Both placeholders hold the same text, but each missing reference is substituted
      ' independently. With only the generator missing, the text reads "Set variable V value to
      ' new number from (???)".
      Const UNKNOWN_GENERATOR As String = "(???)"
      Dim strName As String = UNKNOWN_GENERATOR
      Dim generator = Me.NumberGenerator
      If generator IsNot Nothing Then strName = generator.DisplayName

      Const UNKNOWN_VARIABLE As String = "(???)"
      Dim strVariable As String = UNKNOWN_VARIABLE
      Dim targetVariable = Me.Variable
      If targetVariable IsNot Nothing Then strVariable = targetVariable.DisplayName

      Return String.Format("Set variable {0} value to new number from {1}", strVariable, strName)
    End Get
  End Property

End Class

''' <summary>
''' Carries no settings of its own, and its display text is fixed. Its constructors are Friend, so
''' it can only be created inside this assembly.
''' </summary>
Public Class ApplyChangesActionStepSection
  Inherits VariableActionStepSection

  Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:ApplyChangesActionStep Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return "Apply Changes"
    End Get
  End Property
End Class

''' <summary>
''' Mirrors the apply step: no settings, fixed display text, and Friend-only construction.
''' </summary>
Public Class CancelChangesActionStepSection
  Inherits VariableActionStepSection

  Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:CancelChangesActionStep Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return "Cancel Changes"
    End Get
  End Property
End Class
End Namespace
