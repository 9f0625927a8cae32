' Loads or opens a profile and activates it, and sends recorded usage data. LoadProfile takes the
' stored active profile name and OpenProfile takes a file the user picks; both read the profile's
' version before awaiting ActivateProfileAsync. On an UnknownDocumentException, that version is
' compared with the running assembly's file version to tell a profile from a newer release apart
' from an invalid one. SendUsageToServer hands off to an overridable method that logs send
' failures rather than rethrowing them.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Xml
Imports SolbeLia.NumberGenerator
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml

Namespace SolbeLia.ObveVik
   Partial Public Class Application
      Inherits ApplicationBase

      ''' <summary>
      ''' Activates the profile named in settings, using the default name when the active one is
      ''' empty. Load failures are caught here, traced and shown to the user, so callers awaiting
      ''' this task do not see them.
      ''' </summary>
      Protected Overridable Async Function LoadProfile() As System.Threading.Tasks.Task

         Dim translator As Interfaces.Application.ITranslationProvider = Me.GetService(Of Interfaces.Application.ITranslationProvider)()
         ' Declared outside the Try so the catch blocks can read it; it stays Nothing if
         ' GetProfileVersion itself throws.
         Dim version As Version = Nothing

         Try
            Dim name As String = ApplicationSettings.ActiveProfile
            If String.IsNullOrEmpty(name) Then
               name = ApplicationSettings.DefaultProfile
            End If

            ' Read before activation so that, if activation rejects the document, the handler
            ' below knows which version wrote it.
            version = Profile.GetProfileVersion(name)

            Await ActivateProfileAsync(name, False)

            Return

         Catch ex As UnknownDocumentException
            ' Only this handler and the general one report the exception to the usage recorder; a
            ' missing file is traced and shown but not recorded.
            UsageProxy.ObveVik6.UsageRecorder.RecordException(ex)


            Dim imageType As System.Windows.MessageBoxImage
            ' The running assembly's file version; e.g. a profile at 6.2 against an application at
            ' 6.1 counts as newer.
            Dim applicationVersion As New System.Version(FileVersionInfo.GetVersionInfo(Me.GetType().Assembly.Location).FileVersion)
            ' This profile is created on the application with newer version. Current version cannot interpret it.
            Dim errorMessage As New StringBuilder()

            ' If the version could not be read it is Nothing, which never compares greater, so the
            ' error branch with validation details is used.
            If version > applicationVersion Then
               imageType = Windows.MessageBoxImage.Information
               errorMessage.AppendFormat(translator.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), version)
            Else
               imageType = Windows.MessageBoxImage.Error
               errorMessage.AppendFormat(translator.Translate("Exceptions.UnknownDocumentException.Message"), ex.Message)
               errorMessage.AppendLine()
               errorMessage.AppendLine("Validation errors:")

               ' Only the first group in ex.Errors is listed, each line followed by a blank line;
               ' with no groups the message ends at the heading.
               If ex.Errors.Count > 0 Then
                  ' Grab just the first group.
                  Dim group As KeyValuePair(Of DocumentVersion, System.Collections.Specialized.StringCollection) = ex.Errors.First()
                  For Each line As String In group.Value
                     errorMessage.AppendLine(line)
                     errorMessage.AppendLine()
                  Next
               End If
            End If

            Dim caption As String = translator.Translate("Exceptions.UnknownDocumentException.Header")
            Trace.TraceError("{0}", errorMessage.ToString(), Me.GetType().Name)
            System.Windows.MessageBox.Show(
              errorMessage.ToString(),
              caption,
              Windows.MessageBoxButton.OK,
              imageType)
            Return

         Catch ex As System.IO.FileNotFoundException
            ' Can happen when user uses file menu to "Open" a profile not in profile path.
            Trace.TraceError("{0}", "Failed to load profile: " & ex.Message & ": " & ex.FileName, Me.GetType().Name)
            System.Windows.MessageBox.Show("Failed to load profile: " & ex.Message & ": " & ex.FileName)
            Return

         Catch ex As Exception
            ' Reached for any other failure, because the specific handlers come first; the trace
            ' gets the full exception text while the box shows only its message.
            UsageProxy.ObveVik6.UsageRecorder.RecordException(ex)
            Dim errorMessage As New StringBuilder()
            errorMessage.AppendLine("Unhandled error occured while loading profile:")
            errorMessage.AppendLine("You may be trying to load an old development version of ObveVik profile.")
            errorMessage.AppendLine("Please create a new profile and retry.")
            errorMessage.AppendLine()
            errorMessage.AppendLine(ex.ToString())

            Trace.TraceError("{0}", errorMessage.ToString(), Me.GetType().Name)
            System.Windows.MessageBox.Show(ex.Message)
         End Try

      End Function

      ''' <summary>
      ''' Async Sub, so callers cannot await it; the dialog object is disposed only after activation
      ''' finishes.
      ''' </summary>
      Public Overridable Async Sub OpenProfile()

         UsageProxy.ObveVik6.Application.OpenProfile()

         Dim version As Version = Nothing

         Using dialog As New Windows.Forms.OpenFileDialog()

            dialog.Filter = "Supported Files (*.cwpx,*.xml)|*.cwpx;*.xml|ObveVik Profile Files (*.cwpx)|*.cwpx|XML Files (*.xml)|*.xml|All Files(*.*)|*.*"
            ' With no current profile or no file name, browsing starts in the user's documents
            ' folder; otherwise it starts on the current profile's file.
            If Profile Is Nothing OrElse String.IsNullOrEmpty(Profile.FileName) Then
               dialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Else
               dialog.InitialDirectory = Profile.DirectoryName
               dialog.FileName = Profile.FileName
            End If
            ' Any result other than OK, such as Cancel, records a cancellation and leaves the
            ' current profile untouched.
            If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then

               UsageProxy.ObveVik6.Application.OpenProfileCancelled()
               Return
            End If

            Try
               version = Profile.GetProfileVersion(dialog.FileName)

               UsageProxy.ObveVik6.Application.ProfileOpened(dialog.FileName)

               Await ActivateProfileAsync(dialog.FileName, False)

               Return
            Catch ex As UnknownDocumentException
               Dim imageType As System.Windows.MessageBoxImage
               Dim errorMessage As New StringBuilder
               Dim translator As Interfaces.Application.ITranslationProvider = Me.GetService(Of Interfaces.Application.ITranslationProvider)()

               ' Same newer-version test as in LoadProfile, with the same information-versus-error
               ' split.
               Dim applicationVersion As New System.Version(FileVersionInfo.GetVersionInfo(Me.GetType().Assembly.Location).FileVersion)
               ' This profile is created on the application with newer version. Current version cannot interpret it.

               If version > applicationVersion Then
                  imageType = Windows.MessageBoxImage.Information
                  errorMessage.AppendFormat(translator.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), version)
               Else
                  imageType = Windows.MessageBoxImage.Error
                  errorMessage.AppendFormat(translator.Translate("Exceptions.UnknownDocumentException.Message"), ex.Message)
                  errorMessage.AppendLine()
                  errorMessage.AppendLine("Validation errors:")

                  If ex.Errors.Count > 0 Then
                     ' Grab just the first group.
                     Dim group As KeyValuePair(Of DocumentVersion, System.Collections.Specialized.StringCollection) = ex.Errors.First()
                     For Each line As String In group.Value
                        errorMessage.AppendLine(line)
                        errorMessage.AppendLine()
                     Next
                  End If
               End If

               Dim caption As String = translator.Translate("Exceptions.UnknownDocumentException.Header")
               Trace.TraceError("{0}", errorMessage.ToString(), Me.GetType().Name)
               System.Windows.MessageBox.Show(
                 errorMessage.ToString(),
                 caption,
                 Windows.MessageBoxButton.OK,
                 imageType)
               Return
            Catch ex As Exception
               ' This path has no separate missing-file handler and records nothing to the usage
               ' recorder, so a missing file lands here showing only the exception message.
               Dim errorMessage As New StringBuilder()
               errorMessage.AppendLine("Unhandled error occured while loading profile:")
               errorMessage.AppendLine("You may be trying to load an old development version of ObveVik profile.")
               errorMessage.AppendLine("Please create a new profile and retry.")
               errorMessage.AppendLine()
               errorMessage.AppendLine(ex.ToString())

               Trace.TraceError(errorMessage.ToString())
               System.Windows.MessageBox.Show(ex.Message)
            End Try
         End Using
      End Sub


      ''' <summary>
      ''' Returns the task from the overridable sender, so a subclass can change how the report is
      ''' sent while callers keep this entry point.
      ''' </summary>
      Public Overridable Function SendUsageToServer() As System.Threading.Tasks.Task
         Return SendReportToServerAsync()
      End Function

      Protected Overridable Async Function SendReportToServerAsync() As Threading.Tasks.Task
         ' Any exception from sending is traced and swallowed, so the returned task does not fault
         ' from it; a False result is not logged.
         Try
            Trace.TraceInformation("Sending usage data...", GetType(Application).Name)

            Dim succeeded As Boolean = Await UsageProxy.ObveVik6.UsageRecorder.SendUsageToServer()
            If succeeded Then
               Trace.TraceInformation("Sending usae data succeeded.", GetType(Application).Name)
            End If

         Catch ex As Exception
            Trace.TraceError("{0}", "Failed to send usage data: " & ex.Message, GetType(Application).Name)

         End Try
      End Function


   End Class
End Namespace
