''' <summary>
''' Command to return a license key to the License Server.
''' </summary>
Public Class ReleaseLicenseCommand
    Inherits ServicePresenterCommand

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Activate", "Activate License")
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' get the key that was selected
        Dim key As ActivationKeyPresenter = TryCast(parameter, ActivationKeyPresenter)
        ' A parameter that is not an ActivationKeyPresenter, or a key with no value, is
        ' ignored without any feedback.
        If key IsNot Nothing AndAlso Not String.IsNullOrEmpty(key.Value) Then
            key.Status = "Releasing..."

            ' The release runs on a thread-pool task so the caller returns at once; Status is
            ' cleared only after ReleaseLicenseKey returns.
            Dim t As Task = New Task(Sub()
                                         Me.ServicePresenter.ReleaseLicenseKey(key.Value)
                                         key.Status = String.Empty
                                     End Sub)

            t.Start()
        End If


    End Sub


End Class
