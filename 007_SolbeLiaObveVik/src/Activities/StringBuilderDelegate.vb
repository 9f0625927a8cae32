' Handler signature that receives the builder from StringBuilderActivity by the argument name
' StringBuilder.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
	Public Class StringBuilderDelegate
		Inherits ActivityDelegate

		Public Property StringBuilder As DelegateInArgument(Of Api.IStringBuilder)

	End Class
End Namespace
