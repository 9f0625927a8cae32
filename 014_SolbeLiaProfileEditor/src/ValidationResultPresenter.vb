Imports System.Collections.ObjectModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' The errors and warnings found when a section is validated. The same message is listed once.
''' </summary>
Public Class ValidationResultPresenter
    Inherits PresenterBase

    Private ReadOnly _errors As New ObservableCollection(Of ProfileSectionErrorPresenter)
    Private ReadOnly _warnings As New ObservableCollection(Of ProfileSectionErrorPresenter)

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

    Public ReadOnly Property Errors As ObservableCollection(Of ProfileSectionErrorPresenter)
        Get
            Return _errors
        End Get
    End Property

    Public ReadOnly Property Warnings As ObservableCollection(Of ProfileSectionErrorPresenter)
        Get
            Return _warnings
        End Get
    End Property

    Public ReadOnly Property HasErrors As Boolean
        Get
            Return _errors.Count > 0
        End Get
    End Property

    Public ReadOnly Property HasWarnings As Boolean
        Get
            Return _warnings.Count > 0
        End Get
    End Property

    Public Function TryAddError(item As ProfileSectionErrorPresenter) As Boolean
        Return TryAdd(_errors, item)
    End Function

    Public Function TryAddError(message As String, hint As String) As Boolean
        Return TryAdd(_errors, New ProfileSectionErrorPresenter(ServiceContainer, message, hint))
    End Function

    Public Function TryAddWarning(item As ProfileSectionErrorPresenter) As Boolean
        Return TryAdd(_warnings, item)
    End Function

    Private Shared Function TryAdd(list As ObservableCollection(Of ProfileSectionErrorPresenter), item As ProfileSectionErrorPresenter) As Boolean
        If list.Any(Function(e) e.Message = item.Message) Then Return False
        list.Add(item)
        Return True
    End Function

End Class

''' <summary>
''' An error or a warning of a section: what is wrong, and a hint how to mend it.
''' </summary>
Public Class ProfileSectionErrorPresenter
    Inherits PresenterBase

    Private _message As String
    Private _hint As String

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, message As String, hint As String)
        MyBase.New(serviceContainer)
        _message = message
        _hint = hint
    End Sub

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

End Class

''' <summary>
''' An error or a warning whose message and hint are the translations of the path with ".Message"
''' and ".Hint" added; without a translation the path itself is shown.
''' </summary>
Public Class TranslatedProfileSectionErrorPresenter
    Inherits ProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, localizationPath As String)
        MyBase.New(serviceContainer, Translate(serviceContainer, $"{localizationPath}.Message"), Translate(serviceContainer, $"{localizationPath}.Hint"))
    End Sub

    Private Shared Function Translate(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, path As String) As String
        Dim provider = serviceContainer?.GetService(Of ITranslationProvider)()
        If provider Is Nothing Then Return path
        Return provider.Translate(path, path)
    End Function

End Class
