Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' An entry of a combo box whose text is read from the translations under its localization path.
''' </summary>
Public MustInherit Class ComboBoxItem
    Inherits PresenterBase

    Private ReadOnly _localizationPath As String

    Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, localizationPath As String)
        MyBase.New(serviceContainer)
        _localizationPath = localizationPath
    End Sub

    Public ReadOnly Property LocalizationPath As String
        Get
            Return _localizationPath
        End Get
    End Property

    ''' <summary>
    ''' The translation of the localization path with ".Header" added, or the path's last part.
    ''' </summary>
    Public Overridable ReadOnly Property Header As String
        Get
            Dim fallback = _localizationPath.Substring(_localizationPath.LastIndexOf("."c) + 1)
            Dim provider = ServiceContainer?.GetService(Of ITranslationProvider)()
            If provider Is Nothing Then Return fallback
            Return provider.Translate($"{_localizationPath}.Header", fallback)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Header
    End Function

    ''' <summary>
    ''' Makes the presenter that edits the chosen entry; the parent is the editor that shows it.
    ''' </summary>
    Friend Overridable Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return Nothing
    End Function

End Class
