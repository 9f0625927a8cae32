''' <summary>
''' Save the settings for a service. Does not re-start the service associated with the settings.
''' That will happen when the UI commits the changes in its Apply event.
''' </summary>
Public Class ApplyCommand
    Inherits ServicePresenterCommand

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Save", "Save changes")
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' Saving comes first, so a throwing SaveSettings leaves CanExecute unchanged; Save is
        ' disabled only after a successful save.
        Me.ServicePresenter.SaveSettings()
        Me.CanExecute = False
    End Sub
End Class
