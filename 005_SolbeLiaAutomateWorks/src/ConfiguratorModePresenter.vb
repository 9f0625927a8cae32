Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application

''' <summary>
''' Base of the presenters of the modes that go through a configurator's steps: they list the steps
''' and find the presenter of a listed step.
''' </summary>
Public MustInherit Class ConfiguratorModePresenter
    Inherits TypedModePresenter(Of RunMode)

    Protected Sub New(mode As RunMode)
        MyBase.New(mode)
    End Sub

    ''' <summary>
    ''' The presenter of the step that follows the given one by offset rows; Nothing when the step is
    ''' not listed.
    ''' </summary>
    Public MustOverride Function GetCommandPresenter(info As Command, offset As Integer) As ExecutedCommandPresenter

    ''' <summary>
    ''' The presenter of the given step; Nothing when it is not listed.
    ''' </summary>
    Public Function GetCommandPresenter(info As Command) As ExecutedCommandPresenter
        Return GetCommandPresenter(info, 0)
    End Function

End Class
