''' <summary>
''' Command labelled "Activate", enabled when built; running it does only what the base command's
''' DoExecute does.
''' </summary>
Public Class AddActivationKeyCommand
    Inherits ServicePresenterCommand

    Public Sub New(ByVal parent As ServicePresenter)
        MyBase.New(parent, "Activate", "Activate License")
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
    End Sub
End Class
