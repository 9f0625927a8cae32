' Exposes the base step's section as the concrete type T, so subclasses read typed settings
' without casting.
Namespace SolbeLia.ObveVik
	Public Class TypedCustomActionStep(Of T As CustomActionStepSection)
		Inherits CustomActionStep

		Friend Sub New(ByVal section As T)
			MyBase.New(section)
		End Sub

		Public Shadows ReadOnly Property Section As T
			Get
				Return DirectCast(MyBase.Section, T)
			End Get
		End Property
	End Class
End Namespace
