' Offers StringBuilderActivity under the Strings group without changing its behavior.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
	<ActivityGroup("Strings")>
	Public Class StringBuilder
		Inherits StringBuilderActivity
    End Class

End Namespace
