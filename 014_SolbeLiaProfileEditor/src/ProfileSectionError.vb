' Base for profile-section errors and warnings whose message and hint are translated once, at
' construction, and kept unchanged afterwards. Four shared instances are created when the class's
' shared fields are initialized. Translation resolves an ITranslationProvider from the Enterprise
' Library container, so that container must be ready before any instance is built.
Imports SolbeLia.Interfaces.Application

Public MustInherit Class ProfileSectionError

    Public Shared ReadOnly ChildSectionHasErrorsWarning As ChildSectionHasErrorsWarning = New ChildSectionHasErrorsWarning

    Public Shared ReadOnly SelectedVariableHasBeenDeletedError As SelectedVariableHasBeenDeletedError = New SelectedVariableHasBeenDeletedError

    Public Shared ReadOnly FileNameVariableNotSelectedError As FileNameVariableNotSelectedError = New FileNameVariableNotSelectedError

    Public Shared ReadOnly UnusedVariableWarning As UnusedVariableWarning = New UnusedVariableWarning

    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property Hint As String
        Get
            Return _hint
        End Get
    End Property

    Protected Sub New(localizationPath As String)
        ' For a path X, the keys looked up are X.Message and X.Hint.
        _message = Translate($"{localizationPath}.Message")
        _hint = Translate($"{localizationPath}.Hint")
    End Sub

    Private Shared Function Translate(path As String) As String
        Dim translationProvider = Microsoft.Practices.EnterpriseLibrary.Common.Configuration.EnterpriseLibraryContainer.Current.GetInstance(Of ITranslationProvider)()
        Return translationProvider.Translate(path)
    End Function

    Private _message As String
    Private _hint As String
End Class
