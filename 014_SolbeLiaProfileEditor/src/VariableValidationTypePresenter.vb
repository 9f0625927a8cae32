' Turns validation rule objects into list items for choosing a rule. The non-generic base holds
' the wrapped VariableValidationType and a localization key, and the generic subclass fixes the
' key and gives typed access. FromVariableValidation wraps an existing rule, while
' GetValidationTypes creates one fresh item per supported rule for a section. Equality by rule
' type makes a wrapped existing rule equal to the fresh item of the same kind.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library


Public MustInherit Class VariableValidationTypePresenter
  Inherits ComboBoxItem


  Private _validation As VariableValidationType
  Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, localizationPath As String, v As VariableValidationType)
    ' The key is a fixed prefix plus localizationPath. Through the generic subclass that path is
    ' the rule's type name, giving for example "...ValidationTypes.MinLengthValidationType".
    MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.VariableValidationSection.ValidationTypes." & localizationPath)
    _validation = v
  End Sub

  Friend ReadOnly Property VariableValidationType As VariableValidationType
    Get
      Return _validation
    End Get
  End Property

  Public Overrides Function Equals(obj As Object) As Boolean
    Dim type = TryCast(obj, VariableValidationTypePresenter)
    If (type Is Nothing) Then
      Return False
    End If

    ' Equality ignores the rule's contents: two items are equal whenever their wrapped rules have
    ' the same runtime type, such as two IsNotEmptyValidationType instances created for different
    ' sections.
    Return type.VariableValidationType.GetType() Is VariableValidationType.GetType()
  End Function

  Public Overrides Function GetHashCode() As Integer
    ' Hashes the same runtime type that Equals compares, so equal items always produce equal hash
    ' codes.
    Return VariableValidationType.GetType().GetHashCode()
  End Function

  Public Shared Function FromVariableValidation(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, validation As VariableValidationType) As VariableValidationTypePresenter
    If (validation Is Nothing) Then
      Return Nothing
    End If

    ' Matching is on the exact runtime type, so a subclass of a listed rule falls to Case Else and
    ' yields Nothing, just as a Nothing input does.
    Select Case validation.GetType()
      Case GetType (IsNotEmptyValidationType)
        Return New IsNotEmptyValidationPresenter(serviceContainer, DirectCast(validation, IsNotEmptyValidationType))
      Case GetType (MinLengthValidationType)
        Return New MinLengthValidationPresenter(serviceContainer, DirectCast(validation, MinLengthValidationType))
      Case GetType (MaxLengthValidationType)
        Return New MaxLengthValidationPresenter(serviceContainer, DirectCast(validation, MaxLengthValidationType))
      Case GetType (MinIntegerValidationType)
        Return New MinIntegerValidationPresenter(serviceContainer, DirectCast(validation, MinIntegerValidationType))
      Case GetType (MaxIntegerValidationType)
        Return New MaxIntegerValidationPresenter(serviceContainer, DirectCast(validation, MaxIntegerValidationType))
      Case GetType (IsIntegerValidationType)
        Return New IsIntegerValidationPresenter(serviceContainer, DirectCast(validation, IsIntegerValidationType))
      Case GetType (ExactStringValidationType)
        Return New ExactStringValidationPresenter(serviceContainer, DirectCast(validation, ExactStringValidationType))
      Case GetType (IsDecimalValidationType)
        Return New IsDecimalValidationPresenter(serviceContainer, DirectCast(validation, IsDecimalValidationType))
      Case GetType (IsMatchValidationType)
        Return New IsMatchValidationPresenter(serviceContainer, DirectCast(validation, IsMatchValidationType))
      Case GetType (IsRegexMatchValidationType)
        Return New IsRegexValidationPresenter(serviceContainer, DirectCast(validation, IsRegexMatchValidationType))
      Case GetType (StartsWithValidationType)
        Return New StartsWithValidationPresenter(serviceContainer, DirectCast(validation, StartsWithValidationType))
      Case GetType (EndsWithValidationType)
        Return New EndsWithValidationPresenter(serviceContainer, DirectCast(validation, EndsWithValidationType))
      Case GetType (IsValidFileNameValidationType)
        Return New IsValidFileNameValidationPresenter(serviceContainer, DirectCast(validation, IsValidFileNameValidationType))
      Case GetType (IsValidPathValidationType)
        Return New IsValidPathValidationPresenter(serviceContainer, DirectCast(validation, IsValidPathValidationType))
      Case Else
        Return Nothing
    End Select
  End Function

  Public Shared Function GetValidationTypes(container As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As VariableValidationSection) As IEnumerable (Of VariableValidationTypePresenter)
    ' Each call builds new presenters, and each presenter creates a new rule for the section. The
    ' array order is the enumeration order of the choices, which differs from the order of the
    ' Select Case above.
    Return New VariableValidationTypePresenter() {
        New IsNotEmptyValidationPresenter(container, section),
        New MinLengthValidationPresenter(container, section),
        New MaxLengthValidationPresenter(container, section),
        New IsIntegerValidationPresenter(container, section),
        New IsDecimalValidationPresenter(container, section),
        New MinIntegerValidationPresenter(container, section),
        New MaxIntegerValidationPresenter(container, section),
        New ExactStringValidationPresenter(container, section),
        New IsMatchValidationPresenter(container, section),
        New IsRegexValidationPresenter(container, section),
        New StartsWithValidationPresenter(container, section),
        New EndsWithValidationPresenter(container, section),
        New IsValidFileNameValidationPresenter(container, section),
        New IsValidPathValidationPresenter(container, section)
      }
  End Function
End Class


''' <summary>
''' Generic layer that ties a presenter to one rule class T, so the constructor accepts only a T and
''' the localization key is taken from T's name.
''' </summary>
Public MustInherit Class VariableValidationTypePresenter (Of T As VariableValidationType)
  Inherits VariableValidationTypePresenter


  Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As T)
    MyBase.New(serviceContainer, GetType (T).Name, type)
  End Sub


  Friend Shadows ReadOnly Property VariableValidationType As T
    Get
      ' The cast always succeeds because the only stored value arrives through the constructor as
      ' a T. Code holding a base reference still gets the untyped property, because this one
      ' shadows it rather than overriding it.
      Return DirectCast(MyBase.VariableValidationType, T)
    End Get
  End Property
End Class
