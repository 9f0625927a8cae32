''' <summary>
''' Wraps one VariableGroupSection, or Nothing for the blank entry, and exposes its Id and, as Name,
''' its DisplayName. Both return an empty string when the section is Nothing, so the blank choice
''' shows as empty text instead of failing.
''' </summary>
Public Class VariableGroupPresenter
    Friend Sub New(section As VariableGroupSection)
        _groupSection = section
    End Sub

    Public ReadOnly Property Id As String
        Get
            If _groupSection Is Nothing Then Return String.Empty
            Return _groupSection.Id
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            If _groupSection Is Nothing Then Return String.Empty
            Return _groupSection.DisplayName
        End Get
    End Property
    Public ReadOnly Property VariableGroupSection As VariableGroupSection
        Get
            Return _groupSection
        End Get
    End Property

    Private _groupSection As VariableGroupSection

End Class
