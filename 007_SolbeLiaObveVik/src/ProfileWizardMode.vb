' Hosts the profile wizard as an application mode. Activate creates a usage-tracking state object
' and a fresh presenter, and Terminate disposes that state. Close, called through IWizardContainer
' when the wizard ends, returns to the previous mode, or to home mode if there was none.
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6

Namespace SolbeLia.ObveVik
<Interfaces.Application.Mode>
Public Class ProfileWizardMode
    Inherits ModeBase
    Implements IWizardContainer

	Private _state As IDisposable


	Public Sub New(application As Interfaces.Application.IApplication)
        MyBase.New(application)
    End Sub

	Public ReadOnly Property Presenter As ProfileWizardModePresenter
		Get
			Return CType(MyBase.Presenter, ProfileWizardModePresenter)
		End Get
	End Property

	Public Overrides Sub Activate()
		MyBase.Activate()
		_state = New UsageProxy.ObveVik6.ProfileWizardMode()
		MyBase.Presenter = New ProfileWizardModePresenter(Me)

	End Sub

	Public Overrides Sub Terminate()
		MyBase.Terminate()
		' Terminate must follow Activate; otherwise _state is Nothing and Dispose throws.
		_state.Dispose()
		_state = Nothing
	End Sub

	Public Sub Close(applyChanges As Boolean) Implements IWizardContainer.Close
		Dim app = Application
		If app.PreviousMode Is Nothing Then
			app.ActivateHomeMode()
			Return
		End If
		app.ActivateMode(app.PreviousMode)
	End Sub

	Private ReadOnly Property IWizardContainer_Application As Application Implements IWizardContainer.Application
		Get
			Return MyBase.Application
		End Get
	End Property
End Class
End Namespace
