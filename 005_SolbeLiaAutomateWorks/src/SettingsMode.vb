Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' The mode that edits the application's registry settings; the worker's settings mode.
''' </summary>
<Mode>
Public Class SettingsMode
    Inherits Mode

    Public Sub New(application As WorkerApplication)
        Me.New(CType(application, Application))
        Presenter = New WorkerSettingsModePresenter(Me)
    End Sub

    Protected Sub New(application As Application)
        MyBase.New(application)
    End Sub

    ''' <summary>
    ''' The presenter reads the stored settings when the mode starts.
    ''' </summary>
    Public Overrides Sub Activate()
        MyBase.Activate()
        DirectCast(Presenter, SettingsModePresenter).RevertChanges()
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

End Class

''' <summary>
''' The settings mode of the add-in and the stand-alone program.
''' </summary>
<Mode>
Public Class AutomateWorksSettingsMode
    Inherits SettingsMode

    Public Sub New(application As AutomateWorksApplication)
        MyBase.New(application)
        Presenter = New AutomateWorksSettingsModePresenter(Me)
    End Sub

End Class
