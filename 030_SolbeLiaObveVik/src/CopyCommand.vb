''' <summary>
''' Always-executable command bound to one CopyMode; running it runs the base execution and then
''' tells that mode to continue copying through ContinueCopying.
''' </summary>
Public Class CopyCommand
    Inherits SolbeLia.Library.CommandPresenterBase

    Private _mode As CopyMode

#Region "Init"

    Friend Sub New(mode As CopyMode)
        MyBase.New("Modes.CopyMode.CopyCommand")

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

        _mode.ContinueCopying()
    End Sub

End Class
