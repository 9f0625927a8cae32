Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik
	''' <summary>
	''' The <see cref = "WizardPagePresenter">presenter</see> for the
	''' <see cref = "SelectProfileWizardPage"></see>.
	''' </summary>
	Public Class SelectProfilePagePresenter
		Inherits WizardPagePresenter

		Friend Sub New(parent As WizardPresenter)
			MyBase.New(parent)
		End Sub

		''' <summary>
		''' Gets the <see cref = "SelectPropertiesPagePresenter"></see>
		''' </summary>
		''' <returns>Returns the 
		''' <see cref = "SelectPropertiesPagePresenter"></see>.</returns>
		Public Overrides Function GetNextPage() As WizardPagePresenter
			' Each call builds a new presenter, so no page state carries over between navigations.
			Return New SelectPropertiesPagePresenter(Parent)
		End Function

		''' <summary>
		''' Gets the <see cref = "WelcomePagePresenter"></see>.
		''' </summary>
		''' <returns>Returns the
		''' <see cref = "WelcomePagePresenter"></see>.</returns>
		Public Overrides Function GetPreviousPage() As WizardPagePresenter
			Return New WelcomePagePresenter(Parent)
		End Function

		''' <summary>
		''' Gets the currently selected 
		''' <see cref = "VersionedXmlDocument.FileName">profile name.</see>
		''' </summary>
		Public ReadOnly Property ProfileName As String
			Get
				' Both casts throw if Parent is not a ProfileWizardPresenter or Profile is not a
				' VersionedXmlDocument, and a Nothing profile fails on FileName.
				Return CType(CType(Parent, ProfileWizardPresenter).Profile, VersionedXmlDocument).FileName
			End Get
		End Property

		'''<summary>
		'''Activates the presenter
		'''</summary>
		Public Overrides Sub Activate()
			' The command states below are set after the base call, so they are what holds on this
			' page whatever the base sets.
			MyBase.Activate()

			Parent.ShowNextPageCommand.CanExecute = True
			Parent.ShowPreviousPageCommand.CanExecute = True
			Parent.OkCommand.CanExecute = False
			Parent.CancelCommand.CanExecute = True
		End Sub


	End Class

End Namespace
