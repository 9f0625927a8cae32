' Modal dialog that activates, refreshes or releases a license key, or changes the server and ISV
' ports, depending on ActivationWindowMode. On load it fills the fields from Wrapper if one is
' set, otherwise from the presenter's current ports, and then enables the inputs for the mode. The
' mode's button runs DoProcess, which checks the input on the UI thread, locks the UI and calls
' the ServicePresenter on a background task. While that task runs, the window is the controller's
' status listener. The result is passed back through the dispatcher to show either the OK state or
' the normal state with the error, and the window closes only through DoClose.
Imports System.Windows
Imports SolbeLia.Library.Common
Imports SolbeLia.Security.Licenses

Partial Public Class ActivationWindow
    Implements IActionControllerStatusListener

    ''' <summary>
    ''' Optional license file for the dialog to work on; if it is set before the window loads, its
    ''' key and ports prefill the fields instead of the presenter's current ports.
    ''' </summary>
    Public Shared ReadOnly WrapperProperty As DependencyProperty = DependencyProperty.Register("Wrapper", GetType(SolbeLia.Security.ServiceManager.LicenseController.LicenseFileWrapper), GetType(ActivationWindow))

    <CLSCompliant(False)>
    Public Property Wrapper() As SolbeLia.Security.ServiceManager.LicenseController.LicenseFileWrapper
        Get
            Return GetValue(WrapperProperty)
        End Get
        Set(ByVal value As SolbeLia.Security.ServiceManager.LicenseController.LicenseFileWrapper)
            SetValue(WrapperProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Loaded and every state method read this, so it must be set before the window is shown;
    ''' nothing rebuilds the layout if it changes later.
    ''' </summary>
    Public Property ActivationWindowMode As ActivationWindowMode = ActivationWindowMode.Activate

    ''' <summary>
    ''' Guard for the Closing handler; only DoClose sets it, and it is never reset.
    ''' </summary>
    Private _allowCancel As Boolean = False

    ''' <summary>
    ''' Cancels every close attempt, including the title-bar close button, until DoClose lifts the
    ''' guard; this keeps the dialog open while a background operation runs.
    ''' </summary>
    Private Sub ActivationWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not _allowCancel Then
            e.Cancel = True
        End If
    End Sub

    Private Sub ActivationWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetNormalState("")
        Dim ServicePresenter = DirectCast(DataContext, ServicePresenter)
        ' True when the presenter reports no activations; in Activate mode this makes the port
        ' fields editable only while nothing is activated.
        Dim HasActivations As Boolean = Not ServicePresenter.HasActivations
        If Wrapper Is Nothing Then
            ActivationKeyTextBox.Text = String.Empty
            ServerPortTextBox.Text = (ServicePresenter.CurrentServerPort).ToString()
            ISVPortTextBox.Text = (ServicePresenter.CurrentISVPort).ToString()
        Else
            ' A given Wrapper supplies the key and overrides the presenter's current ports.
            ServerPortTextBox.Text = (Wrapper.Settings.ServerPort).ToString()
            ISVPortTextBox.Text = (Wrapper.Settings.ISVPort).ToString()
            ActivationKeyTextBox.Text = Wrapper.Key
        End If

        ' Disabled by default; each mode branch below sets it again.
        ServerPortTextBox.IsEnabled = False

        If ActivationWindowMode = ActivationWindowMode.Activate Then
            Info.Visibility = Visibility.Collapsed
            ActivationKeyTextBox.IsEnabled = True
            ISVPortTextBox.IsEnabled = HasActivations
            ServerPortTextBox.IsEnabled = HasActivations
            ActivationGroup.Header = "Activate new license"
        ElseIf (ActivationWindowMode = ActivationWindowMode.Refresh) Then
            Info.Visibility = Visibility.Visible
            Info.Text = "Refresh will reactivate the license on activation server."

            ' Refresh reuses the key and ports already shown, so every field is read-only.
            ActivationKeyTextBox.IsEnabled = False
            ISVPortTextBox.IsEnabled = False
            ServerPortTextBox.IsEnabled = False
            ActivationGroup.Header = "Refresh license"
        ElseIf (ActivationWindowMode = ActivationWindowMode.Release) Then
            Info.Visibility = Visibility.Collapsed

            ISVPortTextBox.IsEnabled = False
            ServerPortTextBox.IsEnabled = False
            ActivationKeyTextBox.IsEnabled = False
            ActivationGroup.Header = "Release license"
        ElseIf (ActivationWindowMode = ActivationWindowMode.ServerPort) Then
            Info.Visibility = Visibility.Collapsed
            Info.Text = "Server port change will reactivate all licenses on activation server."
            ' Server-port mode edits both ports and reuses RefreshButton, relabelled, as its
            ' action button; Refresh_Click still ends in ChangeServerPorts because DoProcess
            ' chooses the call by mode, not by button.
            ActivationKeyTextBox.IsEnabled = False
            ISVPortTextBox.IsEnabled = True
            ServerPortTextBox.IsEnabled = True
            ActivationGroup.Header = "Change server port"
            RefreshButton.Content = "Change"
        End If
    End Sub

    ''' <summary>
    ''' Checks the key, the server port, the ISV port and the 5054 rule, in that order, and stops at
    ''' the first failure with a message box, leaving the controls unchanged. Only after every check
    ''' passes does it lock the UI and start the task; the inputs are copied into locals first, so
    ''' the task never reads controls.
    ''' </summary>
    Private Sub DoProcess(ByVal successMessage As String)
        Dim ServicePresenter = DirectCast(DataContext, ServicePresenter)
        ServicePresenter.LicenseFileController.StatusListener = Me
        Dim ActivationKey = ActivationKeyTextBox.Text.Trim()
        ' Only server-port mode accepts an empty key, since that operation needs none.
        If String.IsNullOrEmpty(ActivationKey) And Not ActivationWindowMode = ActivationWindowMode.ServerPort Then
            MessageBox.Show("Activation key not provided.", "Error")
            Return
        End If
        Dim ServerPort As Integer = 0
        If Not Integer.TryParse(ServerPortTextBox.Text, ServerPort) Then
            MessageBox.Show("Server port is not a number.", "Error")
            Return
        End If
        Dim ISVPort As Integer = 0
        ' In server-port mode a non-numeric ISV port is not rejected; TryParse then leaves ISVPort
        ' at 0, and ChangeServerPorts receives that 0.
        If Not Integer.TryParse(ISVPortTextBox.Text, ISVPort) And Not ActivationWindowMode = ActivationWindowMode.ServerPort Then
            MessageBox.Show("ISV port is not a number.", "Error")
            Return
        End If

        ' Release skips this check, so Release with ISV port 5054 goes ahead, while Activate with
        ' server port 5054 stops here.
        If Not ActivationWindowMode = ActivationWindowMode.Release And (ISVPort = 5054 Or ServerPort = 5054) Then
            Dim Message As New System.Text.StringBuilder
            Message.AppendLine("Port 5054 is not allowed.")
            Message.AppendLine("When license service is started service configuration address http://localhost:5054 interferes with this port.")
            MessageBox.Show(Message.ToString(), "Error")
            Return
        End If

        ' Disables every input and button, including Cancel, so no second operation can start and
        ' the dialog cannot be dismissed until the task reports back.
        SetActivationState()

        ' Runs on a thread-pool thread; any exception becomes the failure message instead of
        ' escaping the task.
        Dim ActivationTask = New Task(Sub()
                                          Dim Success As Boolean = False
                                          Dim FailureMessage As String = String.Empty
                                          Try
                                              If ActivationWindowMode = ActivationWindowMode.Activate Then
                                                  ServicePresenter.ActivateLicenseKey(ActivationKey, ServerPort, ISVPort)
                                              ElseIf (ActivationWindowMode = ActivationWindowMode.Refresh) Then
                                                  ' Refresh makes the same call as Activate, using the
                                                  ' existing key and ports.
                                                  ServicePresenter.ActivateLicenseKey(ActivationKey, ServerPort, ISVPort)
                                              ElseIf (ActivationWindowMode = ActivationWindowMode.Release) Then
                                                  ServicePresenter.ReleaseLicenseKey(ActivationKey)
                                              ElseIf (ActivationWindowMode = ActivationWindowMode.ServerPort) Then
                                                  ServicePresenter.ChangeServerPorts(ServerPort, ISVPort)
                                              End If
                                              Success = True
                                          Catch ex As Exception
                                              FailureMessage = ex.Message
                                          Finally
                                              ' Detaches the listener in Finally, on success or
                                              ' failure, so later controller status changes no
                                              ' longer reach this window.
                                              ServicePresenter.LicenseFileController.StatusListener = Nothing
                                          End Try
                                          If Success Then
                                              ' Controls must be updated on the UI thread, hence
                                              ' BeginInvoke; success shows only the OK button, and
                                              ' failure restores the mode's normal state with the
                                              ' error text.
                                              Me.Dispatcher.BeginInvoke(New VoidDelegate(Sub() SetOkState(successMessage)))
                                          Else
                                              Me.Dispatcher.BeginInvoke(New VoidDelegate(Sub() SetNormalState(FailureMessage)))
                                          End If
                                      End Sub)
        ActivationTask.Start()
    End Sub

    ''' <summary>
    ''' The controller calls this during an operation, possibly off the UI thread, so the status
    ''' text is set through the dispatcher.
    ''' </summary>
    Public Sub OnStatusChanged(sender As ActivationController) Implements IActionControllerStatusListener.OnStatusChanged
        Me.Dispatcher.BeginInvoke(New VoidDelegate(Sub() StatusMessageBlock.Text = sender.Status))
    End Sub

    ''' <summary>
    ''' Visible only for the button that matches the current mode; in Release mode, for example,
    ''' only ReleaseButton is shown.
    ''' </summary>
    Private Function ModeToVisibility(mode As ActivationWindowMode) As Visibility
        If (ActivationWindowMode = mode) Then
            Return Visibility.Visible
        End If
        Return Visibility.Collapsed
    End Function

    Private Function ModeToEnabled(mode As ActivationWindowMode) As Boolean
        Return ActivationWindowMode = mode
    End Function

    ''' <summary>
    ''' Keeps the mode's button visible but disabled, so the layout stays the same while work is in
    ''' progress.
    ''' </summary>
    Private Sub SetActivationState()
        ActivationGroup.IsEnabled = False
        ButtonStackPanel.IsEnabled = False
        ActivateButton.Visibility = ModeToVisibility(ActivationWindowMode.Activate)
        ActivateButton.IsEnabled = False
        RefreshButton.Visibility = ModeToVisibility(ActivationWindowMode.Refresh)
        RefreshButton.IsEnabled = False
        ReleaseButton.Visibility = ModeToVisibility(ActivationWindowMode.Release)
        ReleaseButton.IsEnabled = False
        CancelButton.Visibility = Visibility.Visible
        CancelButton.IsEnabled = False
        OkButton.Visibility = Visibility.Collapsed
        OkButton.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Editable state used on load and after a failure; the status text shows the failure message,
    ''' or is cleared on load.
    ''' </summary>
    Private Sub SetNormalState(ByVal statusMessage As String)
        ActivationGroup.IsEnabled = True
        ButtonStackPanel.IsEnabled = True
        StatusMessageBlock.Text = statusMessage
        ' Server-port mode hides the key field and makes RefreshButton the single enabled action.
        If ActivationWindowMode = ActivationWindowMode.ServerPort Then
            ActivationKeyLabel.Visibility = Visibility.Collapsed
            ActivationKeyTextBox.Visibility = Visibility.Collapsed
            ISVPortTextBox.Visibility = Visibility.Visible
            ISVPortLabel.Visibility = Visibility.Visible
            ActivateButton.Visibility = Visibility.Collapsed
            ActivateButton.IsEnabled = False
            RefreshButton.Visibility = Visibility.Visible
            RefreshButton.IsEnabled = True
            ReleaseButton.Visibility = Visibility.Collapsed
            ReleaseButton.IsEnabled = False
            CancelButton.Visibility = Visibility.Visible
            CancelButton.IsEnabled = True
            OkButton.Visibility = Visibility.Collapsed
            OkButton.IsEnabled = False
        Else
            ActivateButton.Visibility = ModeToVisibility(ActivationWindowMode.Activate)
            ActivateButton.IsEnabled = ModeToEnabled(ActivationWindowMode.Activate)
            RefreshButton.Visibility = ModeToVisibility(ActivationWindowMode.Refresh)
            RefreshButton.IsEnabled = ModeToEnabled(ActivationWindowMode.Refresh)
            ReleaseButton.Visibility = ModeToVisibility(ActivationWindowMode.Release)
            ReleaseButton.IsEnabled = ModeToEnabled(ActivationWindowMode.Release)
            CancelButton.Visibility = Visibility.Visible
            CancelButton.IsEnabled = True
            OkButton.Visibility = Visibility.Collapsed
            OkButton.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Final state after success: the inputs stay locked and OK is the only button, so closing is
    ''' the only next step.
    ''' </summary>
    Private Sub SetOkState(ByVal statusMessage As String)
        ActivationGroup.IsEnabled = False
        ButtonStackPanel.IsEnabled = True
        ActivateButton.Visibility = Visibility.Collapsed
        ActivateButton.IsEnabled = False
        RefreshButton.Visibility = Visibility.Collapsed
        RefreshButton.IsEnabled = False
        ReleaseButton.Visibility = Visibility.Collapsed
        ReleaseButton.IsEnabled = False
        CancelButton.Visibility = Visibility.Collapsed
        CancelButton.IsEnabled = False
        OkButton.Visibility = Visibility.Visible
        OkButton.IsEnabled = True
        StatusMessageBlock.Text = statusMessage
    End Sub

    Private Sub DoClose()
        ' The guard must be lifted before Close, or the Closing handler would cancel this close.
        _allowCancel = True
        Close()
    End Sub

    Private Sub Button_Click_Ok(sender As Object, e As RoutedEventArgs)
        DoClose()
    End Sub

    ''' <summary>
    ''' Each action handler passes only the message shown on success; DoProcess chooses the actual
    ''' operation from the mode.
    ''' </summary>
    Private Sub Activate_Click(sender As Object, e As RoutedEventArgs)
        DoProcess("License activated successfully.")
    End Sub

    Private Sub Refresh_Click(sender As Object, e As RoutedEventArgs)
        DoProcess("Done.")
    End Sub

    Private Sub Release_Click(sender As Object, e As RoutedEventArgs)
        DoProcess("License released successfully.")
    End Sub

    Private Sub Cancel_Click(sender As Object, e As RoutedEventArgs)
        DoClose()
    End Sub

    Private Sub Ok_Click(sender As Object, e As RoutedEventArgs)
        DoClose()
    End Sub

End Class
