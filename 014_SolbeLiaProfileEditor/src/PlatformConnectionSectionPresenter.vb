' Presents a platform connection section of a profile and opens an editor that can test the stored
' connection settings. The section presenter uses the section's display name as its header and
' creates a PlatformConnectionEditorPresenter when editing starts. The editor reports VaultView
' changes upward through UserMadeChanges. TestConnection runs an asynchronous login, CSRF-token
' fetch and logout, then shows the outcome in a message box on the dispatcher thread.
Imports SolbeLia.ObveVik

Public Class PlatformConnectionSectionPresenter
    Inherits ProfileSectionPresenter(Of PlatformConnectionSection)
    Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As PlatformConnectionSection)
        MyBase.New(serviceContainer, section)
    End Sub

    ''' <summary>
    ''' hideAdvancedSettings is not used here; the editor receives only this presenter and the close
    ''' callback.
    ''' </summary>
    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New PlatformConnectionEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.DisplayName
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Return MyBase.DoValidate
    End Function

End Class

Public Class PlatformConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of PlatformConnectionSectionPresenter)


    Private _vaultView As VaultViewInfo
    Friend Sub New(section As PlatformConnectionSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)

    End Sub
    Public Property VaultView As VaultViewInfo
        Get
            Return _vaultView
        End Get
        Set(value As VaultViewInfo)
            ' This is a reference comparison, so assigning the same instance again does not mark
            ' the profile as changed.
            If _vaultView IsNot value Then
                _vaultView = value
                UserMadeChanges()
            End If
        End Set
    End Property

    Public ReadOnly Property CanTestConnection As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns at once without waiting. The two continuations have exclusive options, so only one
    ''' of them runs for a given outcome. A cancelled task matches neither.
    ''' </summary>
    Public Sub TestConnection()
        Dim task = InternalTestConnection()
        task.ContinueWith(Sub(task1 As Threading.Tasks.Task)
                              ' Continuations do not run on the UI thread, so the message box is
                              ' marshalled through Dispatcher.Invoke.
                              Dispatcher.Invoke(Sub()
                                                    System.Windows.MessageBox.Show("Connected successfully", "Connection successful!")
                                                End Sub)
                          End Sub, Threading.Tasks.TaskContinuationOptions.OnlyOnRanToCompletion)
        task.ContinueWith(Sub(task2 As Threading.Tasks.Task)
                              ' A faulted task exposes an AggregateException. Its InnerException
                              ' is the exception rethrown by InternalTestConnection.
                              Dim msg As String = task2.Exception.InnerException.Message
                              ' When login succeeds but access is refused, the user sees a
                              ' checklist naming the collaborative space instead of the raw
                              ' exception text.
                              If TypeOf task2.Exception.InnerException Is Platform.Connection.UnauthorizedAccessException Then
                                  Dim errorMessage As New Text.StringBuilder
                                  Dim csName = SectionPresenter.Section.CollaborativeSpaceName
                                  errorMessage.AppendLine($"Login succeeded, but the access is denied to the collaborative space ""{csName}"".")
                                  errorMessage.AppendLine()
                                  errorMessage.AppendLine("Please verify the following:")
                                  errorMessage.AppendLine()
                                  errorMessage.AppendLine("1) Company name setting equals company name specified in the platform settings")
                                  errorMessage.AppendLine("2) Collaborative space exists")
                                  errorMessage.AppendLine("3) Access Role setting equals actual access role of the user or agent in the collaborative space settings")
                                  msg = errorMessage.ToString()

                              End If
                              Dispatcher.Invoke(Sub()
                                                    System.Windows.MessageBox.Show(msg, "Connection failed!")
                                                End Sub)
                          End Sub, Threading.Tasks.TaskContinuationOptions.OnlyOnFaulted)

    End Sub

    Private Async Function InternalTestConnection() As Task
        Dim platformSection = SectionPresenter.Section
        Dim credentials As Platform.Connection.PlatformCredentials
        ' The authentication method only selects the credential type. Both types get the same
        ' security context, user name and decrypted password.
        If SectionPresenter.Section.AuthenticationMethod = ObveVik.PlatformAuthenticationMethod.PdmVault Then
            credentials = New Platform.Connection.AgentCredentials(platformSection.SecurityContext, platformSection.Username, platformSection.DecryptedPassord)
        Else
            credentials = New Platform.Connection.PassportCredentials(platformSection.SecurityContext, platformSection.Username, platformSection.DecryptedPassord)
        End If

        Dim app As New Platform.Connection.PlatformApi(platformSection.TenantId, platformSection.Region, platformSection.Server)
        Try
            Await app.Login(credentials)
            ' A CSRF failure is stored rather than thrown, so logout still runs before the error
            ' is raised.
            Dim csrfError As Exception = Nothing
            Try
                Dim csrfResult = Await app.Application.GetCsrfToken()
                ' A null result or a null token counts as a failure, just like an exception from
                ' the call.
                If csrfResult Is Nothing OrElse csrfResult.Csrf Is Nothing Then
                    Throw New Exception("Failed to get CSRF token")
                End If
            Catch ex As Exception
                csrfError = ex
            End Try

            ' Logout is reached whenever login succeeded.
            Await app.Logout(credentials)
            ' ExceptionDispatchInfo rethrows the stored exception with its original stack trace.
            ' The outer catch then logs it, and TestConnection reports it like any other failure.
            If csrfError IsNot Nothing Then
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(csrfError).Throw()
            End If
        Catch ex As Exception
            Trace.TraceError(ex.ToString)
            Throw
        End Try
    End Function
End Class
