' Deletes either one named configuration or every configuration except the active one from the
' active SOLIDWORKS document, and can rename the active configuration afterwards. Execute chooses
' the mode and keeps the active configuration from being deleted. PerformDeletion makes the delete
' call and turns a failed result into DeleteConfigurationFailedException. The exception classes
' below carry the selection name through SelectionException and support serialization.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Delete active configuration command implementation.
	''' </summary>
	Public Class DeleteConfigurationCommandImplementation

		Inherits ModelingCommandImplementation(Of DeleteConfigurationCommand)

		Friend Sub New(ByVal info As DeleteConfigurationCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Performs the command on the active document.
		''' </summary>
		''' <exception cref="DeleteConfigurationFailedException">Failed to delete configuration.</exception>
		<CLSCompliant(False)>
		Public Overrides Sub Execute(
			ByVal token As System.Threading.CancellationToken)

			Dim doc As ModelDoc2 = Me.GetActiveModel()
			Dim activeConfiguration As SolidWorksAlias.Configuration
			Dim deleteAll As Boolean = Command.DeleteAllConfigurations
			Dim newActiveConfiguration As String = Command.NewActiveConfigurationName

			' With no active document the command returns silently instead of throwing.
			If doc IsNot Nothing Then
				activeConfiguration = doc.GetActiveConfiguration()

				If deleteAll Then
					Dim configNames() As String = doc.GetConfigurationNames()
					Dim configName As String

					' The active configuration is skipped by name. With Default (active), A and B,
					' only A and B are deleted. The first failure throws, so later names are never
					' reached.
					For i As Integer = 0 To UBound(configNames)
						configName = configNames(i)

						If Not (String.Equals(configName, activeConfiguration.Name)) Then
							PerformDeletion(doc, configName, activeConfiguration)
						End If
					Next

					' Renaming happens after the deletions and applies to any name that is not
					' Nothing, including an empty string.
					If newActiveConfiguration IsNot Nothing Then
						activeConfiguration.Name = Command.NewActiveConfigurationName
					End If
				Else

					If String.IsNullOrEmpty(Command.ConfigurationName) Then
						Throw New DeleteConfigurationFailedException("Configuration name was not provided.", Command.EffectiveSelectionName)
					End If

					' String.Equals compares case-sensitively, so a name that differs from the
					' active one only in case passes this check and reaches the delete call.
					If String.Equals(Command.ConfigurationName, activeConfiguration.Name) Then
						Throw New DeleteConfigurationFailedException("Cannot delete currently active configuration. Change to another configuration before trying to delete this configuration.", Command.EffectiveSelectionName)
					Else
						PerformDeletion(doc, Command.ConfigurationName, activeConfiguration)
					End If

				End If
			End If
		End Sub

		Private Function PerformDeletion(ByVal model As ModelDoc2, ByVal configurationName As String,
									   ByVal activeConfiguration As SolidWorksAlias.Configuration) As Boolean
			Dim sConfigurationToDelete As SolidWorksAlias.Configuration = model.GetConfigurationByName(configurationName)
			' The function returns True whenever it returns at all, because a False result is
			' turned into an exception.
			Dim result As Boolean = model.DeleteConfiguration2(configurationName)

			If Not (result) Then
				Throw New DeleteConfigurationFailedException(
					"Unable to delete configuration.",
					Command.EffectiveSelectionName)
			End If

			Return result
		End Function

	End Class

	''' <summary>
	''' Exception raised when Delete Component command failed.
	''' </summary>
	<Serializable>
	Public Class DeleteComponentFailedException

		Inherits SelectionException

		Public Sub New(ByVal message As String, ByVal selectionName As String)
			MyBase.New(message, selectionName)
		End Sub

		''' <summary>
		''' Serialization constructor; the base class restores all state.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

	End Class

	''' <summary>
	''' Exception raised when Delete Configuration command failed.
	''' </summary>
	<Serializable>
	Public Class DeleteConfigurationFailedException

		Inherits SelectionException

		Public Sub New(ByVal message As String, ByVal selectionName As String)
			MyBase.New(message, selectionName)
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

	End Class
End Namespace
