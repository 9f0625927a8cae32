' Wraps exceptions thrown while UndoManager undoes or redoes a unit.
Namespace SolbeLia.Library.Application
Public Class UndoOperationFailedException
	Inherits Exception

	Friend Sub New(message As String, inner As Exception)
		MyBase.New(message, inner)
	End Sub
End Class

End Namespace
