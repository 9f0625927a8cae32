' A delegate type with a single string input, UserName, that a scheduling activity fills when it
' invokes the handler.
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities
Public Class UserNameDelegate
    Inherits System.Activities.ActivityDelegate

	Private _userName As System.Activities.DelegateInArgument(Of String)
	Public Property UserName As DelegateInArgument(Of String)
		Get
			Return _UserName
		End Get
		Set(value As DelegateInArgument(Of String))
			_UserName = Value
		End Set
	End Property

End Class
End Namespace
