''' <summary>
''' Command that releases the license key held by an ActivationKeyPresenter passed as its parameter.
''' Other parameter types and empty keys are ignored. Otherwise the presenter's Status shows
''' "Releasing..." while ReleaseLicenseKey runs on a background task, and Status is cleared once
''' that call returns.
''' </summary>
Public Class ReleaseLicenseCommand : Inherits ServicePresenterCommand
    ''' Constructor of the command

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Activate", "Activate License")
        MyBase.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim Presenter = TryCast(parameter, ActivationKeyPresenter)
        If Presenter Is Nothing Then
            Return
        End If
        If String.IsNullOrEmpty(Presenter.Value) Then
            Return
        End If
        Presenter.Status = "Releasing..."
        Dim Task As New Task(Sub()
                                 MyBase.ServicePresenter.ReleaseLicenseKey(Presenter.Value)
                                 Presenter.Status = ""
                             End Sub)
        Task.Start()
    End Sub
End Class
