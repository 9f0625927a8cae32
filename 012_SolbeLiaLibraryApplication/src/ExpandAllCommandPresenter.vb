' Two commands that act on one diagnostics view presenter, which is passed in at construction. One
' calls the presenter's ExpandAll and the other its CollapseAll. Each reports that it can always
' execute.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.Library.Application
	Public Class ExpandAllCommandPresenter
		Inherits CommandPresenterBase

		Private _diagp As DiagnosticsViewPresenter

		Public Sub New(ByVal app As IApplication, ByVal diagp As DiagnosticsViewPresenter)
            MyBase.New(app)
            _diagp = diagp
        End Sub

		''' <summary>
		''' Always returns True, so this override never refuses to run, whatever the parameter.
		''' </summary>
		Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
			Return True
		End Function

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			_diagp.ExpandAll()
		End Sub
	End Class

	Public Class CollapseAllCommandPresenter
		Inherits CommandPresenterBase

		Private _diagp As DiagnosticsViewPresenter

		Public Sub New(ByVal app As IApplication, ByVal diagp As DiagnosticsViewPresenter)
			MyBase.New(app)
			_diagp = diagp
		End Sub

		''' <summary>
		''' Same unconditional rule as the expand command, so the two stay symmetric.
		''' </summary>
		Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
			Return True
		End Function

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			_diagp.CollapseAll()
		End Sub
	End Class
End Namespace
