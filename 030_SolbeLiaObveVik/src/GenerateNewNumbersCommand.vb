''' <summary>
''' Always-executable command bound to one CopyMode; running it starts generating new numbers only
''' when the mode reports it is not already working, otherwise nothing happens beyond the base
''' execution.
''' </summary>
Public Class GenerateNewNumbersCommand
    Inherits SolbeLia.Library.CommandPresenterBase

    Private _mode As CopyMode

#Region "Init"

    Friend Sub New(mode As CopyMode)
        MyBase.New("Modes.CopyMode.GenerateNewNumbersCommand")

        _mode = mode

        CanExecute = True
    End Sub

#End Region

    Public ReadOnly Property Mode As CopyMode
        Get
            Return _mode
        End Get
    End Property


    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        If Not _mode.IsWorking Then
            _mode.BeginGeneratingNewNumbers()
        End If
    End Sub

End Class
