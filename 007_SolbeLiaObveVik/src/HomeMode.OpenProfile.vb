' Opens a profile file picked on the home screen by activating it through the application, and
' turns any load failure into a message box plus a trace entry. A name that is null, empty or not
' an existing file is ignored with no message. When the profile cannot be understood, the
' profile's stored version is compared with the running assembly's file version. A newer profile
' gets an informational notice, and anything else gets an error listing validation messages.
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Reflection

Namespace SolbeLia.ObveVik
Partial Public Class HomeMode
    Inherits ModeBase

    Private Async Sub OpenProfile(profileName As String)
        ' Proceeds only when the name is non-empty and the file exists on disk; otherwise nothing
        ' is shown or logged.
        If Not (String.IsNullOrEmpty(profileName) OrElse IO.File.Exists(profileName) = False) Then
            ' The version is read before activation, inside the Try, so the failure branch can
            ' compare it with this assembly's file version.
            Dim profileVersion As Version = Nothing
            Dim translationProvider = Application.GetService(Of ITranslationProvider)

            Try
                ' If reading the version throws, profileVersion stays Nothing, and the comparison
                ' in the handler below is then false, so the error branch is taken.
                profileVersion = Profile.GetProfileVersion(profileName)
                Await Application.ActivateProfileAsync(profileName, False)
            Catch ue As UnknownDocumentException
                Dim currentVersion = New Version(FileVersionInfo.GetVersionInfo(Me.GetType().Assembly.Location).FileVersion)
                Dim sb = New Text.StringBuilder
                Dim title As String
                Dim icon As MessageBoxImage
                ' For example, a profile stamped 3.0 opened by a 2.5 build is reported as coming
                ' from a newer version rather than as invalid.
                If profileVersion > currentVersion Then
                    icon = MessageBoxImage.Information
                    sb.AppendFormat(translationProvider.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), profileVersion)
                Else
                    icon = MessageBoxImage.Error
                    sb.AppendFormat(translationProvider.Translate("Exceptions.UnknownDocumentException.Message"), ue.Message)
                    sb.AppendLine()
                    sb.AppendLine("Validation errors:")
                    ' Only the first group of validation errors is printed, one message per
                    ' paragraph.
                    If ue.Errors.Count > 0 Then
                        Dim firstValidationError = ue.Errors.First
                        Dim erros = firstValidationError.Value
                        For Each errorMessage In erros
                            sb.AppendLine(errorMessage)
                            sb.AppendLine()
                        Next
                    End If
                End If
                title = translationProvider.Translate("Exceptions.UnknownDocumentException.Header")
                Trace.TraceError("{0}", sb.ToString(), Me.GetType().Name)
                MessageBox.Show(sb.ToString(), title, MessageBoxButton.OK, icon)
            Catch fe As IO.FileNotFoundException
                ' The existence check above does not rule this out, because the file can disappear
                ' between the check and the load.
                Trace.TraceError("Failed to load profile: {0}: {1}", fe.Message, fe.FileName, Me.GetType().Name)
                MessageBox.Show("Failed to load profile: " & fe.Message & ": " & fe.FileName)
            Catch e As Exception
                ' The detailed text with the stack trace is traced, while the user sees only the
                ' short exception message.
                Dim sb = New Text.StringBuilder()
                sb.AppendLine("Unhandled error occured while loading profile:")
                sb.AppendLine("You may be trying to load an old development version of ObveVik profile.")
                sb.AppendLine("Please create a new profile and retry.")
                sb.AppendLine()
                sb.AppendLine(e.ToString())
                Trace.TraceError("{0}", sb.ToString(), Me.GetType().Name)
                MessageBox.Show(e.Message)
            End Try
        End If
    End Sub

End Class
End Namespace
