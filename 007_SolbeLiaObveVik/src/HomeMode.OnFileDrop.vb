' Handles a file dropped on the home mode by activating it as a profile, and turns each load
' failure into a trace error and a message box. The profile version is read before activation so
' that, when the document is rejected as unknown, the handler can compare it with the running
' assembly's file version. That comparison picks either an informational message about a newer
' version or a stop message that lists validation errors. Missing files and all other exceptions
' get their own simpler messages.
Imports System.IO
Imports System.Windows
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik

    Partial Public Class HomeMode
        Inherits ModeBase

        Protected Overrides Async Function OnFileDrop(fileName As String) As System.Threading.Tasks.Task

            ' A missing file or an empty path is ignored silently, with no message or trace.
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then
                Return
            End If

            ' This is read inside the Try, so a failure here is caught by the handlers below.
            Dim profileVersion As Version = Nothing
            Dim translations = Application.GetService(Of ITranslationProvider)()

            Try
                profileVersion = Profile.GetProfileVersion(fileName)
                Await Application.ActivateProfileAsync(fileName, False)

            Catch notSupported As UnknownDocumentException

                ' The application version is taken from the file version of the assembly that
                ' contains this class.
                Dim appVersion = New Version(FileVersionInfo.GetVersionInfo(Me.GetType().Assembly.Location).FileVersion)

                Dim messageBuilder = New System.Text.StringBuilder()
                Dim messageType As System.Windows.MessageBoxImage
                ' If GetProfileVersion threw, profileVersion is still Nothing, and comparing
                ' Nothing with a Version gives False, so the Stop branch is used.
                If profileVersion > appVersion Then   'Normal upgrade scenario -a newer version existed when this profile was created.
                    messageType = MessageBoxImage.Information
                    messageBuilder.AppendFormat(translations.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), profileVersion)

                Else 'This is a bit less normal. Somehow the user is either using a dev version; can use an old version without upgrade protection built in or they have modified their profiles incorrectly.
                    messageType = MessageBoxImage.Stop
                    messageBuilder.AppendFormat(translations.Translate("Exceptions.UnknownDocumentException.Message"), notSupported.Message)
                    messageBuilder.AppendLine()

                    messageBuilder.AppendLine("Validation errors:")

                    Dim errorsFound = notSupported.Errors
                    If errorsFound.Count > 0 Then
                        ' Only the first entry of the Errors collection is listed, with each of
                        ' its messages followed by a blank line.
                        Dim firstDocument = errorsFound.First()
                        Dim documentErrors = firstDocument.Value
                        For Each firstVersionError In documentErrors
                            messageBuilder.AppendLine(firstVersionError)
                            messageBuilder.AppendLine()
                        Next

                    End If

                End If

                Dim messageTitle = translations.Translate("Exceptions.UnknownDocumentException.Header")

                Trace.TraceError("{0}", messageBuilder.ToString(), Me.GetType().Name)
                MessageBox.Show(messageBuilder.ToString(), messageTitle, MessageBoxButton.OK, messageType)

            Catch fileError As FileNotFoundException
                Trace.TraceError("Failed to load profile: {0}: {1}", fileError.Message, fileError.FileName, Me.GetType().Name)
                MessageBox.Show("Failed to load profile: " & fileError.Message & ": " & fileError.FileName)
            Catch ex As Exception
                Dim messageBuilder As New System.Text.StringBuilder()
                messageBuilder.AppendLine("Unhandled error occured while loading profile:")
                messageBuilder.AppendLine("You may be trying to load an old development version of ObveVik profile.")
                messageBuilder.AppendLine("Please create a new profile and retry.")

                messageBuilder.AppendLine()
                messageBuilder.AppendLine(ex.ToString())

                Trace.TraceError("{0}", messageBuilder.ToString(), Me.GetType().Name)
                ' The trace gets the full exception text and the guidance lines, but the user sees
                ' only ex.Message.
                MessageBox.Show(ex.Message)
            End Try
        End Function

    End Class

End Namespace
