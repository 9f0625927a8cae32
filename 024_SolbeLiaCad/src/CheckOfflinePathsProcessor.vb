''' <summary>
''' Holds a FlattenedComponents collection but does no work of its own: it declines per-component
''' pre- and post-processing, and its Terminate only calls the base termination.
''' </summary>
<ComponentProcessor()>
Public Class CheckOfflinePathsProcessor
	Inherits ComponentProcessor

	Private _flattened As ComponentCollection

	Public Sub New()
		MyBase.New(GetType(CheckOfflinePathsProcessor))
		Me.Description = "CheckOfflineProcessor"

	End Sub

	Public Sub New(source As XElement)
		MyBase.New(source)
		Me.Description = "CheckOfflineProcessor"

	End Sub

	''' <summary>
	''' Stored for callers; nothing in this class reads it.
	''' </summary>
	Public Property FlattenedComponents As ComponentCollection
		Get
			Return _flattened
		End Get
		Set(value As ComponentCollection)
			_flattened = value
		End Set
	End Property

	Protected Overrides Function ShouldPreProcessComponent(component As Component) As Boolean
		Return False
	End Function

	Protected Overrides Function ShouldPostProcessComponent(component As Component) As Boolean
		Return False
	End Function

	Protected Overrides Sub Terminate()

		MyBase.Terminate()

	End Sub

End Class
