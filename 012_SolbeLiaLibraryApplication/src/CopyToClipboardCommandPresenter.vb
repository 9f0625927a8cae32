' Copies the text returned by the diagnostics view presenter's GetClipboard onto the system
' clipboard; the command can always execute.
Imports System.Windows
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
	Public Class CopyToClipboardCommandPresenter
		Inherits CommandPresenterBase

		Private _diagp As DiagnosticsViewPresenter

		Public Sub New(ByVal app As IApplication, ByVal diagp As DiagnosticsViewPresenter)
			MyBase.New(app)
			_diagp = diagp
		End Sub

		Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
			Return True
		End Function

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			' This is the WPF Clipboard from System.Windows, and SetText replaces whatever the
			' clipboard held before.
			Clipboard.SetText(_diagp.GetClipboard())
		End Sub
	End Class
End Namespace
