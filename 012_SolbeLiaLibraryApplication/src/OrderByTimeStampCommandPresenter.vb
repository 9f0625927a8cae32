' Command that makes the diagnostics view presenter reorder its entries, by calling OrderEntries
' on the presenter given at construction. It can always execute.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.Library.Application
	Public Class OrderByTimeStampCommandPresenter
		Inherits CommandPresenterBase

		Private _presenter As DiagnosticsViewPresenter

		Public Sub New(ByVal app As IApplication, ByVal presenter As DiagnosticsViewPresenter)
			MyBase.New(app)
			_presenter = presenter
		End Sub

		Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
			Return True
		End Function

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			_presenter.OrderEntries()
		End Sub
	End Class
End Namespace
