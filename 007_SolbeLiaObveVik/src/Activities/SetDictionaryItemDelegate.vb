' Defines delegate shapes for dictionary items: the Set variant hands the key and value out of the
' handler, and the Get variant passes them into it.
Namespace SolbeLia.ObveVik.Activities

	Public Class SetDictionaryItemDelegate(Of TKey, TValue)
		Inherits System.Activities.ActivityDelegate
		Public Property Key() As System.Activities.DelegateOutArgument(Of TKey)
		Public Property Value() As System.Activities.DelegateOutArgument(Of TValue)
	End Class

	Public Class GetDictionaryItemDelegate(Of TKey, TValue)
		Inherits System.Activities.ActivityDelegate
		Public Property Key() As System.Activities.DelegateInArgument(Of TKey)
		Public Property Value() As System.Activities.DelegateInArgument(Of TValue)
	End Class
End Namespace
