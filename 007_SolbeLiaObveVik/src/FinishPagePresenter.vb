' Finishes the profile wizard by saving the profile built on the previous page, activating it and
' reporting any load failure in a message box. The profile file name from the previous page drives
' the whole sequence: it is written first, its version is read from it, and then it is passed to
' the application for activation. Load failures are handled here, not rethrown. The wizard's back,
' next and cancel commands are then disabled whatever the outcome.
Imports SolbeLia.Library.Xml
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports System.Text

Namespace SolbeLia.ObveVik
Partial Public Class FinishPagePresenter
    Inherits ProfileWizardPage

    Public Overrides Async Sub Finish()
        MyBase.Finish()

        ' Saving comes first because both the version read and the activation below read this same
        ' file.
        PreviousPage.Profile.SaveAs(PreviousPage.ProfileFileName)

        Dim translationProvider = ServiceContainer.GetService(Of ITranslationProvider)
        Dim profileVersion = Profile.GetProfileVersion(PreviousPage.ProfileFileName)

        Try
            Await Parent.Container.Application.ActivateProfileAsync(PreviousPage.ProfileFileName, False)
        Catch ue As UnknownDocumentException
            ' The running version is the file version of the assembly that holds this presenter
            ' type, so a profile can be compared against the build that is loading it.
            Dim currentVersion = New Version(FileVersionInfo.GetVersionInfo(Me.GetType().Assembly.Location).FileVersion)
            Dim sb = New Text.StringBuilder
            Dim title As String
            Dim icon As MessageBoxImage
            ' Versions compare component by component, so a profile at 2.1 against a running 2.0
            ' takes the informational branch, while 2.0 against 2.0 or 2.1 takes the error branch
            ' with validation details.
            If profileVersion > currentVersion Then
                icon = MessageBoxImage.Information
                sb.AppendFormat(translationProvider.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), profileVersion)
            Else
                icon = MessageBoxImage.Error
                sb.AppendFormat(translationProvider.Translate("Exceptions.UnknownDocumentException.Message"), ue.Message)
                sb.AppendLine()
                sb.AppendLine("Validation errors:")
                ' Only the first entry of the error collection is listed; its value is a sequence
                ' of messages, and each message is followed by a blank line.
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
            Trace.TraceError("Failed to load profile: {0}: {1}", fe.Message, fe.FileName, Me.GetType().Name)
            MessageBox.Show("Failed to load profile: " & fe.Message & ": " & fe.FileName)
        Catch e As Exception
            ' The full text, including the exception's stack trace, goes only to the trace log;
            ' the message box shows just the exception message.
            Dim sb = New StringBuilder()
            sb.AppendLine("Unhandled error occured while loading profile:")
            sb.AppendLine("You may be trying to load an old development version of ObveVik profile.")
            sb.AppendLine("Please create a new profile and retry.")
            sb.AppendLine()
            sb.AppendLine(e.ToString())
            Trace.TraceError("{0}", sb.ToString(), Me.GetType().Name)
            MessageBox.Show(e.Message)
        End Try

        ' This runs after every path, because none of the handlers above rethrows.
        Parent.ShowPreviousPageCommand.CanExecute = False
        Parent.ShowNextPageCommand.CanExecute = False
        Parent.CancelCommand.CanExecute = False
    End Sub

End Class
End Namespace
