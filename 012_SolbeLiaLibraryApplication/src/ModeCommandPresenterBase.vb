' Base for commands that belong to one mode. The mode's application goes to the base presenter,
' and the mode is stored before AddHandlers runs, so that step can already read Mode. The
' localization path is built from the mode type and the concrete command class rather than from a
' stored string. Dispose releases the base, then runs RemoveHandlers, and then drops the mode
' reference.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
''' <summary>
''' Defines the presenter of a command that belongs to a mode.
''' </summary>
Public Class ModeCommandPresenterBase
    Inherits CommandPresenterBase
#Region "Constructors"

    Protected Sub New(mode As IApplicationMode)
        MyBase.New(mode.Application)
        _mode = mode
        AddHandlers()
    End Sub

    Protected Sub New(mode As IApplicationMode, localizationPath As String)
        MyBase.New(mode.Application, localizationPath)
        _mode = mode
        AddHandlers()
    End Sub
#End Region
#Region "Properties"

    Private _mode As IApplicationMode

    Protected ReadOnly Property Mode As IApplicationMode
        Get
            Return _mode
        End Get
    End Property

    Public Overrides ReadOnly Property LocalizationPath As String
        Get
            ' GetType returns the runtime class even through MyBase. A command class OpenCommand
            ' in a mode class EditMode therefore gets "Modes.EditMode.Commands.OpenCommand".
            Return String.Format("Modes.{0}.Commands.{1}", Mode.ModeType.Name, MyBase.GetType.Name)
        End Get
    End Property
#End Region
#Region "Methods"

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        RemoveHandlers()
        _mode = Nothing
    End Sub

#End Region

End Class
End Namespace
