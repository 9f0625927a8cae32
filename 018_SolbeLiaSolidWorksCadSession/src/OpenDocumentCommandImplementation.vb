Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Adds nothing of its own and relies entirely on the inherited members, including
	''' EffectiveFileName.
	''' </summary>
	Public Class OpenDocumentCommandImplementation
		Inherits DocumentCommandImplementation

		Friend Sub New (info as SolbeLia.Interfaces.Cad.DocumentCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub
	End Class
End Namespace
