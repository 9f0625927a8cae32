' Lazily yields the Command-derived types declared in Command's assembly.
Imports SolbeLia.Interfaces
Imports System.ComponentModel

Public MustInherit Partial Class Command
	Implements INotifyPropertyChanged


	Private Shared Iterator Function Types() As System.Collections.Generic.IEnumerable(Of Type)
		For Each t In GetType(Command).Assembly.GetTypes()
			' Command itself also passes, being assignable from itself.
			If GetType(Command).IsAssignableFrom(t) Then
				Yield t
			End If
		Next
	End Function

End Class
