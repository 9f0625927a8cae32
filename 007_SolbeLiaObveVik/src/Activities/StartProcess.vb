' Starts an external process with a hidden window and optional stream redirection, then exposes
' the resulting Process object through Result. If a UseProcess handler is set, it is scheduled
' with the process and the activity completes after that handler finishes. Nothing here waits for
' the process or disposes of it, so whoever reads Result or handles UseProcess owns it.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("Process")>
	Public Class StartProcess
		Inherits ObveVikActivityBase

		<Category("Input")>
		<Description("Process path to start.")>
		Public Property ProcessPath As InArgument(Of String)

		<Category("Arguments")>
		<Description("Process arguments.")>
		Public Property ProcessArguments As InArgument(Of String)

		<Category("Behavior")>
		<Description("Working directory.")>
		Public Property WorkingDirectory As InArgument(Of String)

		<Category("Behavior")>
		<Description("Redirect standard input.")>
		Public Property RedirectStandardInput As InArgument(Of Boolean)

		<Category("Behavior")>
		<Description("Redirect standard output.")>
		Public Property RedirectStandardOutput As InArgument(Of Boolean)

		<Category("Behavior")>
		<Description("Redirect standard error.")>
		Public Property RedirectStandardError As InArgument(Of Boolean)

		<Category("Output")>
		<Description("Returns the started process.")>
		Public Property Result As OutArgument(Of Process)

		<Browsable(False)>
		Public Property UseProcess As UseProcessDelegate

		Protected Overrides Sub Execute(context As NativeActivityContext)
			If IsCancellationRequested(context) Then
				Return
			End If
			MyBase.Execute(context)

			If Not IsEnabled.Get(context) Then
				OnCompleted(context)
				Return
			End If

			' Every setting is read from the activity arguments except window style and shell use,
			' which are fixed.
			Dim startInfo As ProcessStartInfo = New ProcessStartInfo()
			startInfo.WorkingDirectory = WorkingDirectory.Get(context)
			startInfo.FileName = ProcessPath.Get(context)
			startInfo.Arguments = ProcessArguments.Get(context)
			startInfo.WindowStyle = ProcessWindowStyle.Hidden
			startInfo.RedirectStandardInput = RedirectStandardInput.Get(context)
			startInfo.RedirectStandardOutput = RedirectStandardOutput.Get(context)
			startInfo.RedirectStandardError = RedirectStandardError.Get(context)
			' Stream redirection works only when the shell is not used, so this value has to stay
			' False.
			startInfo.UseShellExecute = False

			Dim process As Process
			process = Process.Start(startInfo)

			' Result is set before any handler runs, so the process is available both to the
			' workflow and to UseProcess.
			Result.Set(context, process)

			If UseProcess Is Nothing OrElse UseProcess.Handler Is Nothing Then
				OnCompleted(context)
			Else
				Dim dictionary As Dictionary(Of String, Object)
				dictionary = New Dictionary(Of String, Object)()

				' The key "Process" binds to the Process argument of UseProcessDelegate by name.
				dictionary.Add("Process", process)

				context.ScheduleDelegate(UseProcess, dictionary, AddressOf OnCompleted)
			End If
		End Sub

	End Class
End Namespace
