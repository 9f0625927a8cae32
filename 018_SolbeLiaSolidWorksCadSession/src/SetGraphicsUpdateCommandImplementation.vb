Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks


Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Command implementation for setting graphics update state of the model.
	''' </summary>
	Public Class SetGraphicsUpdateCommandImplementation

		Inherits ModelingCommandImplementation(Of SetGraphicsUpdateCommand)

		Friend Sub New(ByVal info As SetGraphicsUpdateCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Performs the command on the active document.
		''' </summary>
		''' <exception cref="NoActiveDocumentException">No active document in SOLIDWORKS session.</exception>
		Public Overrides Sub Execute(
			ByVal token As System.Threading.CancellationToken)

			Dim doc As ModelDoc2 = Me.GetActiveModel()
			If doc Is Nothing Then
				Throw New NoActiveDocumentException()
			End If

			' The feature tree and every model view get the same flag, so one call with True
			' undoes one with False.
			doc.FeatureManager.EnableFeatureTree = Command.EnableUpdates
			Dim view As ModelView = doc.GetFirstModelView()

			' Walks all views of the document, not only the active one.
			Do While view IsNot Nothing
				view.EnableGraphicsUpdate = Command.EnableUpdates
				view = view.GetNext()
			Loop
		End Sub

	End Class
End Namespace
