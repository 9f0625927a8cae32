' Writes the active document's file name without its directory into the command, or an empty
' string when no document is active.
Imports System.IO
Imports SolbeLia.Interfaces.Cad


Namespace SolbeLia.SolidWorks.CadSession
	Public Class ReadFileNameCommandImplementation
		Inherits ModelingCommandImplementation(Of ReadFileNameCommand)

		Friend Sub New (info as ReadFileNameCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim doc = MyBase.GetActiveModel
			If doc Is Nothing Then
				Command.FileName = String.Empty
				Exit Sub
			End If

			' Unlike the directory command, the path name is passed on without an empty check.
			Command.FileName = Path.GetFileName (doc.GetPathName)
		End Sub
	End Class
End Namespace
