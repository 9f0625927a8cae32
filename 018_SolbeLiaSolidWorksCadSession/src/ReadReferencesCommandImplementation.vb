' Lists the active document's dependencies as rows of three strings, taken in order from the flat
' array returned by GetDependencies. The target range name must be set, though it is not otherwise
' used here.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Namespace SolbeLia.SolidWorks.CadSession
	Public Class ReadReferencesCommandImplementation
		Inherits DocumentCommandImplementation

		Friend Sub New (command As ReadReferencesCommand, context As DocumentContext)
			MyBase.New (command, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim cmd = CType (Command, ReadReferencesCommand)

			If String.IsNullOrEmpty (cmd.TargetRangeName) Then
				Throw New InvalidOperationException (
					"Target range name is not specified."
				)
			End If

			Dim doc = CType (Context.SolidWorks.ActiveDoc, ModelDoc2)
			If doc Is Nothing Then Throw New NoActiveDocumentException
			Dim docExt As ModelDocExtension = doc.Extension

			Dim deps = CType (docExt.GetDependencies (True, True, True, True, True), Array)

			Dim refs As New List (Of String ())
			Dim i = 0
			Dim vals As List (Of String) = Nothing
			' Values are grouped in threes, and a row is added only when its third value arrives.
			' Seven values therefore give two rows, and the seventh value is dropped.
			For j = 0 To deps.Length - 1
				If i = 0 Then vals = New List (Of String)
				Dim s = CStr (deps.GetValue (j))
				vals.Add (s)
				i += 1
				If i > 2 Then
					refs.Add (vals.ToArray)
					i = 0
				End If
			Next

			cmd.References = refs
		End Sub
	End Class
End Namespace
