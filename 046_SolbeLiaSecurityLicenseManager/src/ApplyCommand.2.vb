''' <summary>
''' Command labelled "Save" that saves settings through the presenter, then turns itself off until
''' other code enables it again.
''' </summary>
Public Class ApplyCommand
    Inherits ServicePresenterCommand

    Public Sub New(ByVal parent As ServicePresenter)
        MyBase.New(parent, "Save", "Save changes")
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Me.ServicePresenter.SaveSettings()
        Me.CanExecute = False
    End Sub
End Class
