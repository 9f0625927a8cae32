Imports System.Runtime.Serialization

Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Excption raised when replacing all components fails.
	''' </summary>
	<Serializable>
	Public Class ReplacingAllComponentsFailedException

		Inherits SelectionException

		Private _componentFileName As String

		Public Sub New(ByVal message As String, ByVal selectionName As String,
					   ByVal componentFileName As String)

			MyBase.New(message, selectionName)
			_componentFileName = componentFileName
		End Sub

		''' <summary>
		''' Deserialization key must match the one written in GetObjectData.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
			_componentFileName = info.GetString("ComponentFileName")
		End Sub

		''' <summary>
		''' The path or file name of the replacement component file.
		''' </summary>
		Public ReadOnly Property ComponentFileName As String
			Get
				Return _componentFileName
			End Get
		End Property

		Public Overrides Sub GetObjectData(
			ByVal info As SerializationInfo, ByVal context As StreamingContext)

			MyBase.GetObjectData(info, context)
			' Written under the same key the deserialization constructor reads.
			info.AddValue("ComponentFileName", _componentFileName)
		End Sub

	End Class
End Namespace
