' Restarts an add-in inside an already running SolidWorks session from the command line. It
' attaches to the running application, reads the filename, message and title switches, unloads and
' reloads the add-in file, and reports the outcome in a message box. It exits silently if no
' instance is running, if filename or message is missing, or if the file does not exist.
Option Explicit On
Option Strict On

Imports SolbeLia.Library.Better
Imports SolidWorks.Interop.sldworks

Friend Module AddinRestarter

	<STAThread()>
	Public Sub Main(arguments As String())

		'
		' Get host
		'
		Dim app As SldWorks = Nothing
		Try
			' GetActiveObject throws a COMException when no instance is running; the catch turns
			' that into "no host".
			app = CType(Runtime.InteropServices.Marshal.GetActiveObject("SldWorks.Application"), SldWorks)
		Catch ex As Runtime.InteropServices.COMException
			app = Nothing
		End Try
		If (app Is Nothing) Then
			Return
		End If

		'
		' Parse arguments
		'
		Dim commandLineParser As New Better.CommandLineParser()
		Call commandLineParser.Commands.Add("filename", "FileName")
		Call commandLineParser.Commands.Add("message", "Message")
		Call commandLineParser.Commands.Add("title", "Title")
		Call commandLineParser.Parse(arguments)

		Dim fileName As String = String.Empty
		Dim message As String = String.Empty
		Dim title As String = String.Empty

		' Unrecognised switches fall through the Select and are ignored, so title may stay empty.
		For Each command As Command In commandLineParser.Result
			Select Case (command.Abbreviation)
				Case "filename"
					fileName = command.Value

				Case "message"
					message = command.Value

				Case "title"
					title = command.Value

			End Select
		Next command

		'
		' Abort, if arguments are invalid
		'
		If (String.IsNullOrEmpty(fileName) Or String.IsNullOrEmpty(message)) Then
			Return
		End If

		'
		' Abort, if add-in file doesn't exist
		'
		If (Not IO.File.Exists(fileName)) Then
			Return
		End If

		'
		' Restart add-in
		'
		Dim [error] As SolidWorks.Interop.swconst.swLoadAddinError_e = CType(-1, SolidWorks.Interop.swconst.swLoadAddinError_e)
		Dim unloadError As Integer = app.UnloadAddIn(fileName)
		If (unloadError = 0) Then [error] = CType(app.LoadAddIn(fileName), SolidWorks.Interop.swconst.swLoadAddinError_e)

		If ([error] = SolidWorks.Interop.swconst.swLoadAddinError_e.swLoadAddinError_NoError) Then
			Call MessageBoxWrapper.Show(message, title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)

		Else
			Call MessageBoxWrapper.Show( _
				"Recovery was not succesful. Please restart the add-in manually.", title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
		End If

	End Sub

End Module
