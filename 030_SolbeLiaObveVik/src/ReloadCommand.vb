''' <summary>
''' Always-executable command holding a CopyModePresenter. Running it reads the presenter's current
''' Mode at that moment, so a replaced mode is picked up. It then resets that mode and has it read
''' the document again, in that order.
''' </summary>
Public Class ReloadCommand
    Inherits SolbeLia.Library.CommandPresenterBase

    Private _modePresenter As CopyModePresenter

#Region "Init"

    Friend Sub New(modePresenter As CopyModePresenter)
        MyBase.New("Modes.CopyMode.ReloadCommand")

        _modePresenter = modePresenter

        CanExecute = True
    End Sub

#End Region

    Public ReadOnly Property Mode As CopyModePresenter
        Get
            Return _modePresenter
        End Get
    End Property


    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim currentMode = _modePresenter.Mode
        currentMode.Reset()
        currentMode.ReadDocument()
    End Sub

End Class
