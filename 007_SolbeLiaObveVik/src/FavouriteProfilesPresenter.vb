' Activates the selected profile file and turns activation failures into a trace entry and a
' message box. The profile version is read from the file first, so that an unknown-document
' failure can be compared with the running assembly's file version to choose between a
' newer-version notice and a list of validation errors. Missing files and any other exception each
' get their own message. Nothing is rethrown, so the returned task completes normally after a
' failure.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Partial Public Class FavouriteProfilesPresenter
        Inherits PresenterBase
        Public Async Function LoadProfileAsync(ByVal outdatedServicePacksAllowed As Boolean) As System.Threading.Tasks.Task
            Dim translations = ServiceContainer.GetService(Of Interfaces.Application.ITranslationProvider)()
            ' Need to use the version directly as it is more accurate than the version stored in the file
            Dim profileVersion As Version = Profile.GetProfileVersion(_selectedProfile.FullName)
            Try
                Await Mode.Application.ActivateProfileAsync(_selectedProfile.FullName, False)
            Catch ex As Library.Xml.UnknownDocumentException
                ' Get the running application version to compare with the profile version
                Dim appVersion As New Version(FileVersionInfo.GetVersionInfo(Me.GetType.Assembly.Location).FileVersion)
                ' Profile has probably a newer version of the application, or maybe a version using a newer schema version
                Dim sb As New StringBuilder
                Dim icon As MessageBoxImage
                ' For example, a profile at 3.2 with an application at 3.1 takes this branch and
                ' only reports the newer version, while equal or older versions fall through to
                ' the error listing.
                If profileVersion > appVersion Then
                    icon = MessageBoxImage.Asterisk
                    sb.AppendFormat(translations.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), profileVersion)
                Else
                    icon = MessageBoxImage.Hand
                    sb.AppendFormat(translations.Translate("Exceptions.UnknownDocumentException.Message"), ex.Message)
                    sb.AppendLine()
                    sb.AppendLine("Validation errors:")
                    If ex.Errors.Count > 0 Then
                        ' Only the texts of the first entry in the error collection are listed,
                        ' each followed by a blank line.
                        Dim firstErrors = ex.Errors.First
                        Dim errors = firstErrors.Value
                        For Each errorText In errors
                            sb.AppendLine(errorText)
                            sb.AppendLine()
                        Next
                    End If
                End If
                Dim header As String = translations.Translate("Exceptions.UnknownDocumentException.Header")
                Trace.TraceError("{0}", sb.ToString, Me.GetType.Name)
                MessageBox.Show(sb.ToString, header, MessageBoxButton.OK, icon)
            Catch ex As FileNotFoundException
                Trace.TraceError("{0}", "Failed to load profile: " & ex.Message & ": " & ex.FileName, Me.GetType.Name)
                MessageBox.Show("Failed to load profile: " & ex.Message & ": " & ex.FileName)
            Catch ex As Exception
                Dim sb As New StringBuilder
                sb.AppendLine("Unhandled error occured while loading profile:")
                sb.AppendLine("You may be trying to load an old development version of ObveVik profile.")
                sb.AppendLine("Please create a new profile and retry.")
                sb.AppendLine()
                sb.AppendLine(ex.ToString)
                Trace.TraceError("{0}", sb.ToString, Me.GetType.Name)
                ' The trace gets the guidance and full exception text, while the user sees only
                ' the exception message.
                MessageBox.Show(ex.Message)
            End Try
        End Function
    End Class
End Namespace
