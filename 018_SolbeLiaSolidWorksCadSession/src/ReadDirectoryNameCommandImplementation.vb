' Writes the active document's directory into the command. It writes an empty string when no
' document is active or the document has no path.
Imports System.IO
Imports SolbeLia.Interfaces.Cad


Namespace SolbeLia.SolidWorks.CadSession
	Public Class ReadDirectoryNameCommandImplementation
		Inherits ModelingCommandImplementation(Of ReadDirectoryNameCommand)

		Friend Sub New (info as ReadDirectoryNameCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim doc = MyBase.GetActiveModel
			If doc Is Nothing Then
				Command.DirectoryName = String.Empty
				Exit Sub
			End If

			Dim pathName = doc.GetPathName
			' An empty path name gives an empty string and is never passed to GetDirectoryName.
			Command.DirectoryName = If (String.IsNullOrEmpty (pathName), String.Empty, Path.GetDirectoryName (pathName))
		End Sub
	End Class
End Namespace
