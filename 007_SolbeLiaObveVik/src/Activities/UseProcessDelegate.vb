' Handler signature for StartProcess that receives the started process by the name Process.
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities
	Public Class UseProcessDelegate
		Inherits ActivityDelegate

		Public Property Process As DelegateInArgument(Of Process)

	End Class
End Namespace
