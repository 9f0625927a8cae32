' Shows one FormatValueSource choice with a translated display name. Equality and hashing follow
' only the wrapped enum value, so a separately created presenter still matches the one that is
' stored.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class FormatValueSourcePresenter
    Inherits PresenterBase

    Private _value As FormatValueSource
    Private _displyaName As String

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, value As FormatValueSource)
        MyBase.New(serviceContainer)
        _value = value
        Dim textLocalizer = serviceContainer.GetService(Of ITranslationProvider)()
        ' The enum member's name fills {0}. For example, ValueSource gives a key ending in
        ' ".FormatValueSource.ValueSource.DisplayName", which is looked up once here and then
        ' cached in _displyaName.
        Dim resourceId = String.Format("Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.VariableTypes.FormatVariableTypeSection.FormatValueSource.{0}.DisplayName", value.ToString())
        _displyaName = textLocalizer.Translate(resourceId)
    End Sub

    Public ReadOnly Property Value As FormatValueSource
        Get
            Return _value
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            Return _displyaName
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        Return _value.GetHashCode()
    End Function

    ''' <summary>
    ''' This accepts either another presenter or a bare FormatValueSource. Both are compared by enum
    ''' value, so a fresh item from FormatVariableSources equals the current selection when they
    ''' wrap the same member.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim equatable As Boolean
        Dim presenter = TryCast(obj, FormatValueSourcePresenter)
        If presenter Is Nothing Then
            equatable = _value.Equals(obj)
        Else
            equatable = _value.Equals(presenter.Value)
        End If
        Return equatable
    End Function

End Class
