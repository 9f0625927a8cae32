' Generic base for print-mode output presenters. The header is the section name, and the base
' UpdateHeader is not called.
Imports SolbeLia.ObveVik

Public Class PrintModeOutputSectionPresenter(Of T As PrintModeOutputSection)
    Inherits ProfileSectionPresenter(Of T)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As T)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()

        Header = Section.Name
    End Sub

    ''' <summary>
    ''' Fixed localization path for context-menu text, shared by subclasses that do not override it.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property LocalizationPathForContextMenu As String
        Get
            Return "Modes.ProfileEditorMode.ProfileSections.ByType.PrintModeOutputSection"
        End Get
    End Property


End Class
