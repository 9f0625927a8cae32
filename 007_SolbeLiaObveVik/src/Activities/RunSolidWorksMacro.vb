' Runs a macro file inside SOLIDWORKS and reports the outcome as a success flag, an error code and
' a message. A relative file name is resolved against the folder of the current profile. Failures
' of the macro call itself do not fault the workflow; they land in the outputs. An optional
' OnMacroCompleted handler then receives the three outputs as arguments before the activity
' completes.
Imports System.Activities
Imports System.ComponentModel
Imports System.IO
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("SOLIDWORKS Native")>
	Public Class RunSolidWorksMacro
		Inherits ObveVikActivityBase

		<RequiredArgument>
		<Category("Input")>
		<Description("Relative or absolute path to macro file.")>
		Public Property MacroFileName As InArgument(Of String)

		<RequiredArgument>
		<Category("Input")>
		<Description("Module name of the macro to run.")>
		Public Property ModuleName As InArgument(Of String) = "main"

		<RequiredArgument>
		<Category("Input")>
		<Description("Procedure name of the macro to be run.")>
		Public Property ProcedureName As InArgument(Of String) = "main"

		<Category("Output")>
		<Description("Returns True if calling macro succeeded.")>
		Public Property Result As OutArgument(Of Boolean)

		<Category("Output")>
		<Description("Error code as specified in SwConst.swRunMacroError_e enumeration.")>
		Public Property ErrorCode As OutArgument(Of Integer)

		<Category("Output")>
		<Description("Returns human-readable error message if running macro failed.")>
		Public Property ErrorMessage As OutArgument(Of String)

		<Browsable(False)>
		Public Property OnMacroCompleted As RunMacroCompletedDelegate

		Protected Overrides Sub Execute(context As NativeActivityContext)
			If IsCancellationRequested(context) Then
				Return
			End If
			MyBase.Execute(context)

			If Not IsEnabled.Get(context) Then
				OnCompleted(context)
				Return
			End If

			' The returned object provides both the profile path for relative names and the
			' application used to find the SOLIDWORKS context.
			Dim cw = GetObveVik(context)
			Dim fileName = MacroFileName.Get(context)

			If String.IsNullOrEmpty(fileName) Then
				Throw New ArgumentException("Failed to run macro: Macro file name is not specified.")
			End If

			' For example, if CurrentProfilePath() is C:\p\run.prof and fileName is m.swp, the
			' file resolves to C:\p\m.swp.
			If Not Path.IsPathRooted(fileName) Then
				fileName = Path.GetDirectoryName(cw.CurrentProfilePath()) + Path.DirectorySeparatorChar + fileName
			End If

			' A missing file is reported through the outputs instead of an exception; only a blank
			' name, or a missing service or context, throws.
			If File.Exists(fileName) = True Then

				Dim contextService = cw.DocumentManagerMode.Application.GetService(Of IDocumentContextService)()
				If contextService Is Nothing Then
					Throw New InvalidOperationException("Failed to run macro: document context service is not initialized properly.")
				End If

				Dim cadApp = contextService.GetContext(DocumentContextType.Solidworks)
				If cadApp Is Nothing Then
					Throw New InvalidOperationException("Failed to run macro: SolidWorks is not running or initialized properly.")
				End If

				' On success, only Result is written; ErrorCode and ErrorMessage are left unset.
				Try
					cadApp.RunMacro(fileName, ModuleName.Get(context), ProcedureName.Get(context))
					Result.Set(context, True)
				Catch ex1 As Global.SolbeLia.SolidWorks.CadSession.RunningMacroFailedException
					ErrorCode.Set(context, ex1.ErrorCode)
					Result.Set(context, False)
					ErrorMessage.Set(context, ex1.Message)
				Catch ex2 As Exception
					Result.Set(context, False)
					ErrorMessage.Set(context, ex2.Message)
					ErrorCode.Set(context, -1)
				Finally
					' Completion is placed in Finally so that it runs after both success and a
					' caught failure.
					If OnMacroCompleted Is Nothing OrElse OnMacroCompleted.Handler Is Nothing Then
						OnCompleted(context)
					Else
						Dim dBag = New Dictionary(Of String, Object)
						dBag.Add("Result", Result.Get(context))
						dBag.Add("ErrorCode", ErrorCode.Get(context))
						dBag.Add("ErrorMessage", ErrorMessage.Get(context))
						' The dictionary keys must match the property names of
						' RunMacroCompletedDelegate for the values to bind. OnCompleted runs once
						' the handler finishes.
						context.ScheduleDelegate(OnMacroCompleted, dBag, AddressOf OnCompleted)
					End If

				End Try

			Else
				' This branch repeats the completion logic from Finally, because the Try block is
				' never entered here.
				ErrorCode.Set(context, -1)
				ErrorMessage.Set(context, "Failed to run macro: Macro file does not exist.")
				Result.Set(context, False)

				If OnMacroCompleted Is Nothing OrElse OnMacroCompleted.Handler Is Nothing Then
					OnCompleted(context)
				Else
					Dim dBag = New Dictionary(Of String, Object)
					dBag.Add("Result", Result.Get(context))
					dBag.Add("ErrorCode", ErrorCode.Get(context))
					dBag.Add("ErrorMessage", ErrorMessage.Get(context))
					context.ScheduleDelegate(OnMacroCompleted, dBag, AddressOf OnCompleted)
				End If

			End If
		End Sub

	End Class

	''' <summary>
	''' Declares the handler signature for OnMacroCompleted. Its three arguments are filled by name
	''' from the dictionary that RunSolidWorksMacro builds.
	''' </summary>
	Public Class RunMacroCompletedDelegate
		Inherits ActivityDelegate

		Public Property Result As DelegateInArgument(Of Boolean)

		Public Property ErrorCode As DelegateInArgument(Of Integer)

		Public Property ErrorMessage As DelegateInArgument(Of String)

	End Class
End Namespace
