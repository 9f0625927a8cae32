' Wraps a ProfileWizardPresenter built from the application's current profile and an empty list of
' strings. It exposes that presenter to the view and disposes it along with itself.
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
Public Class ProfileWizardModePresenter
	Inherits ModePresenterBase
	Private _wizardPresenter As ProfileWizardPresenter

	Friend Sub New(mode As ProfileWizardMode)
		MyBase.New(mode)
		Dim currentProfile = mode.Application.Profile
		_wizardPresenter = New ProfileWizardPresenter(ServiceContainer, mode, currentProfile, New List(Of String))
	End Sub

	Public ReadOnly Property WizardPresenter As ProfileWizardPresenter
		Get
			Return _wizardPresenter
		End Get
	End Property

	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
		_wizardPresenter.Dispose()
	End Sub
End Class
End Namespace
