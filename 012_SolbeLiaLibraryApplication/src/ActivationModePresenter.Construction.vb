Namespace SolbeLia.Library.Application

    Partial Public Class ActivationModePresenter

        ''' <summary>
        ''' Lists the licensed applications, the application's own first, and shows the first.
        ''' </summary>
        Public Sub New(activationMode As ActivationMode)
            MyBase.New(activationMode.Application)
            Me._activationMode = activationMode
            Dim application = TryCast(activationMode.Application, ApplicationBase)
            If application IsNot Nothing Then
                Me._licensedApplications = application.GetProductNames().ToList()
            Else
                Me._licensedApplications = New List(Of String)
            End If
            Me._currentLicensedApplication = Me._licensedApplications.FirstOrDefault()
            Me._showNextLicensedApplicationCommand = New SimpleCommand(activationMode.Application, AddressOf ShowNextLicensedApplication) With {.CanExecute = Me._licensedApplications.Count > 1}
            Me._showPreviousLicensedApplicationCommand = New SimpleCommand(activationMode.Application, AddressOf ShowPreviousLicensedApplication) With {.CanExecute = False}
            Me._activateHomeModeCommand = New SimpleCommand(activationMode.Application, AddressOf activationMode.Close)
            Me._closeCommand = Me._activateHomeModeCommand
            Me.CreateActivationManager()
        End Sub

    End Class

End Namespace
