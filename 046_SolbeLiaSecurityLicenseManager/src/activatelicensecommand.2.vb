''' <summary>
''' Command that opens a modal ActivationWindow with the command's ServicePresenter as its
''' DataContext. It can execute as soon as it is constructed, and it returns only after the dialog
''' closes.
''' </summary>
Public Class ActivateLicenseCommand
    Inherits ServicePresenterCommand

    ''' Constructor of the command

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Activate", "Activate License")
        MyBase.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim win As ActivationWindow = New ActivationWindow
        win.DataContext = MyBase.ServicePresenter
        win.ShowDialog()
    End Sub
End Class
