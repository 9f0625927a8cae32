' Runs the wizard's last step: it saves and loads the profile built on the page before it, then
' offers to open the profile editor on close. Activate saves that page's Profile to its
' ProfileFileName, reads the version stored in the saved file, and then activates the profile in
' the host application. Any load failure is logged and shown in a message box but does not stop
' the page. After the attempt, the wizard's back, next and cancel commands are all disabled, so
' CloseCommand is the only way out.
Imports System.Text
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik
    Public Class FinishPagePresenter
        Inherits ProfileWizardPage

        ''' <summary>
        ''' Starts True, so closing opens the profile editor unless the user clears the option.
        ''' </summary>
        Private _launchProfileEditorAfterClosing As Boolean = True

        Public Sub New(parent As ProfileWizardPresenter, previousPage As GenerateProfilePage)
            MyBase.New(parent, previousPage)

            Title = "Finish"
            ' The close command is created here, not in Activate, so it exists and can run as soon
            ' as the page is built.
            _closeCommand = New SimpleCommand(ServiceContainer, Nothing) With {.CanExecute = True}
        End Sub

        Protected ReadOnly Property PreviousPage() As GenerateProfilePage
            Get
                ' The constructor only accepts a GenerateProfilePage, so this cast holds for any
                ' page built through that constructor.
                Return CType(MyBase.PreviousPage, GenerateProfilePage)
            End Get
        End Property

        Public Property LaunchProfileEditorAfterClosing() As Boolean
            Get
                Return _launchProfileEditorAfterClosing
            End Get
            Set(value As Boolean)
                _launchProfileEditorAfterClosing = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("LaunchProfileEditorAfterClosing"))
            End Set
        End Property

        Private WithEvents _closeCommand As SimpleCommand
        Public ReadOnly Property CloseCommand() As SimpleCommand
            Get
                Return _closeCommand
            End Get
        End Property

        Private Sub _closeCommand_Executed(sender As Object, e As System.EventArgs) Handles _closeCommand.Executed
            If LaunchProfileEditorAfterClosing = True Then
                ' Runs before the container closes, while Parent.Container is still usable, and
                ' opens the file that Activate saved.
                Parent.Container.Application.LaunchProfileEditor(PreviousPage.ProfileFileName)
            End If

            Parent.Container.Close(True)
        End Sub
        Public Overrides Async Sub Activate()
            MyBase.Activate()

            ' The profile is written to disk first, because both the version read and
            ' ActivateProfileAsync below work from the file, not from the in-memory profile.
            PreviousPage.Profile.SaveAs(PreviousPage.ProfileFileName)

            Dim _translator As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()

            Dim _version = Profile.GetProfileVersion(PreviousPage.ProfileFileName)

            Dim _trace_message = ""

            Try

                Await Parent.Container.Application.ActivateProfileAsync(PreviousPage.ProfileFileName, False)

            Catch ex As UnknownDocumentException
                ' The running assembly's file version is compared with the profile's version to
                ' decide whether the document is rejected as too new or as invalid.
                Dim _current_version = New Version(System.Diagnostics.FileVersionInfo.GetVersionInfo(Me.GetType().Assembly.Location).FileVersion)
                Dim _messageBoxText = New StringBuilder()
                Dim _messageBoxImage As MessageBoxImage

                ' A profile version above the running version gets an informational notice. An
                ' equal or lower one is treated as a real validation failure and shown as an
                ' error.
                If _version > _current_version Then
                    _messageBoxImage = MessageBoxImage.Information
                    _messageBoxText.AppendFormat(_translator.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), _version)
                Else
                    _messageBoxImage = MessageBoxImage.Error
                    _messageBoxText.AppendFormat(_translator.Translate("Exceptions.UnknownDocumentException.Message"), ex.Message)
                    _messageBoxText.AppendLine()
                    _messageBoxText.AppendLine("Validation errors:")

                    ' Only the error list of the first entry in ex.Errors is shown, one message
                    ' per line with a blank line after each. With no entries, only the heading is
                    ' printed.
                    If ex.Errors.Count > 0 Then
                        Dim _errors = ex.Errors.First().Value
                        For Each _error As String In _errors
                            _messageBoxText.AppendLine(_error)
                            _messageBoxText.AppendLine()
                        Next _error
                    End If

                End If

                Dim _profile_error As String = _translator.Translate("Exceptions.UnknownDocumentException.Header")

                _trace_message = _messageBoxText.ToString()
                ' The built text is logged with the page type's name passed as a format argument,
                ' so the same text goes to the trace and to the message box.
                Trace.TraceError(_trace_message, Me.[GetType]().Name)

                MessageBox.Show(_messageBoxText.ToString(), _profile_error, MessageBoxButton.OK, _messageBoxImage)

            Catch ex As System.IO.FileNotFoundException
                _trace_message = "Failed to load profile: " & ex.Message & ": " & ex.FileName
                Trace.TraceError(_trace_message, Me.[GetType]().Name)

                MessageBox.Show("Failed to load profile: " & ex.Message & ": " & ex.FileName)

            Catch ex As Exception
                Dim _text = New StringBuilder()

                _text.AppendLine("Unhandled error occured while loading profile:")
                _text.AppendLine("You may be trying to load an old development version of ObveVik profile.")
                _text.AppendLine("Please create a new profile and retry.")

                _text.AppendLine()
                _text.AppendLine(ex.ToString())

                _trace_message = _text.ToString()

                Trace.TraceError(_trace_message, Me.[GetType]().Name)

                ' The user sees only the short exception message, while the trace gets the full
                ' explanation and stack trace built above.
                MessageBox.Show(ex.Message)

            End Try

            ' Reached whatever the load outcome was, because every exception is caught above.
            Parent.ShowPreviousPageCommand.CanExecute = False
            Parent.ShowNextPageCommand.CanExecute = False
            Parent.CancelCommand.CanExecute = False

        End Sub
    End Class
End Namespace
