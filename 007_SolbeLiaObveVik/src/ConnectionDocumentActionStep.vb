' Document action steps that depend on a connection. Each step hands its work to an implementation
' object, and the kind of implementation is chosen from the connection section's runtime type. The
' two concrete step classes only fix the section type. All of the behaviour sits in the
' implementation returned by Create.
Namespace SolbeLia.ObveVik
	Public MustInherit Class ConnectionDocumentActionStep(Of T As ConnectionDocumentActionStepSection)
		Inherits TypedCustomActionStep(Of T)

		Protected Sub New(section As T)
			MyBase.New(section)
		End Sub

		''' <summary>
		''' A new implementation is created on every run and receives the context and the token
		''' unchanged.
		''' </summary>
		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)
			Dim implementation = ConnectionDocumentActioStepImplementation.Create(Me.Section)
			implementation.Execute(context, token)
		End Sub
	End Class

	Public Class FetchDrawingCustomActionStep
		Inherits ConnectionDocumentActionStep(Of FetchDrawingActionStepSection)

		Public Sub New(ByVal section As FetchDrawingActionStepSection)
			MyBase.New(section)
		End Sub
	End Class

	Public Class FetchAllRelatedDocumentsActionStep
		Inherits ConnectionDocumentActionStep(Of FetchAllRelatedDocumentsActionStepSection)
		Public Sub New(ByVal section As FetchAllRelatedDocumentsActionStepSection)
			MyBase.New(section)
		End Sub
	End Class

	''' <summary>
	''' Base type for the connection-specific implementations. It only keeps the section it was
	''' created with.
	''' </summary>
	Public MustInherit Class ConnectionDocumentActioStepImplementation

		Private _section As ConnectionDocumentActionStepSection

		MustOverride Friend Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

		Protected Sub New(ByVal section As ConnectionDocumentActionStepSection)
			_section = section
		End Sub

		Public ReadOnly Property Section As ConnectionDocumentActionStepSection
			Get
				Return _section
			End Get
		End Property

		''' <summary>
		''' Fails early with InvalidOperationException when the section has no connection. The
		''' message then names the missing connection rather than an unknown type.
		''' </summary>
		Public Shared Function Create(ByVal actionSection As ConnectionDocumentActionStepSection) As ConnectionDocumentActioStepImplementation
			If actionSection.Connection Is Nothing Then
				Throw New InvalidOperationException("Invalid action definiton, connection is not set.")
			End If

			' The cases are tested in order and the first true one is used. A vault section goes
			' to the PDM implementation and a platform connection section goes to the platform
			' implementation.
			Select Case True
				Case TypeOf actionSection.Connection Is EpdmVaultSection
					Return PdmDocumentActionStepImplementation.Create(actionSection)

				Case TypeOf actionSection.Connection Is PlatformConnectionSection
					Return PlatformDocumentActionStepImplementation.Create(actionSection)

				Case Else
					' The message includes the runtime type name of the connection, which helps to
					' find unsupported configurations.
					Throw New InvalidOperationException(String.Format("Failed to create action implementation, connection type is invalid: {0}", actionSection.Connection.GetType.Name))
			End Select

		End Function

	End Class


End Namespace
