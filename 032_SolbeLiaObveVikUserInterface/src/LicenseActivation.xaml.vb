' Provides a user control for activating, releasing and borrowing a license through an
' ActivationProvider held in a dependency property. Before each network operation, the button
' handlers check that a usable network interface exists. For operations that go through a license
' manager, they also check that the manager's host name resolves in DNS. They then call the
' provider and turn errors that start with known prefixes into plainer messages, shown in a
' message box or an ExceptionDialog. The radio buttons write the selected activation type into the
' provider, and the control reads it back into the radio buttons on load and whenever the provider
' object is replaced.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Net.NetworkInformation
Imports System.Text
Imports SolbeLia.Security


Partial Public Class LicenseActivation
    Inherits UserControl


    ''' <summary>
    ''' Wrapped CLR property
    ''' </summary>
    Public Shared ReadOnly LicenseActivatorProperty As DependencyProperty = DependencyProperty.Register("LicenseActivator", GetType(SolbeLia.Security.ActivationProvider), GetType(LicenseActivation), New FrameworkPropertyMetadata())

    ''' <summary>
    ''' License activator object
    ''' </summary>
    Public Property LicenseActivator() As SolbeLia.Security.ActivationProvider
        Get
            ' Reads go through GetLicenseActivator and writes through SetLicenseActivator, so the
            ' property can be used from a non-UI thread. Every write raises OnPropertyChanged,
            ' which re-syncs the radio buttons.
            Return GetLicenseActivator()
        End Get
        Set(value As SolbeLia.Security.ActivationProvider)
            SetLicenseActivator(value)
        End Set
    End Property

    ''' <summary>
    ''' True only when the OS reports a network and at least one interface is Up, is neither tunnel
    ''' nor loopback, and has both received and sent IPv4 bytes. For example, an adapter that is Up
    ''' but has sent 0 bytes does not count.
    ''' </summary>
    Private ReadOnly Property AvailableNetworksFound As Boolean
        Get
            ' Fast exit that skips enumerating the interfaces when the OS already reports no
            ' network at all.
            If NetworkInterface.GetIsNetworkAvailable = False Then Return False
            Dim allNis As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
            Dim networkConnected As Boolean = False
            For Each ni As NetworkInterface In allNis
                If ni.OperationalStatus = OperationalStatus.Up Then
                    If Not ni.NetworkInterfaceType = NetworkInterfaceType.Tunnel And Not ni.NetworkInterfaceType = NetworkInterfaceType.Loopback Then
                        Dim stats As IPv4InterfaceStatistics = ni.GetIPv4Statistics
                        If stats.BytesReceived > 0 And stats.BytesSent > 0 Then
                            networkConnected = True
                        End If
                    End If
                End If
            Next
            Return networkConnected
        End Get
    End Property

    ''' <summary>
    ''' Only checks that the license manager name resolves through DNS; no connection to the manager
    ''' is opened. Any resolution exception, such as an empty or unknown host name, yields False.
    ''' </summary>
    Private ReadOnly Property ConnectedToLicenseManager As Boolean
        Get
            Dim ipAddresses As System.Net.IPAddress()
            Try
                ipAddresses = System.Net.Dns.GetHostAddresses(LicenseActivator.LicenseManagerUrl)
            Catch ex As Exception
                Return False
            End Try
            If ipAddresses IsNot Nothing Then
                If ipAddresses.Length > 0 Then
                    Trace.WriteLine("License manager IP: " & ipAddresses(0).ToString())
                    If ipAddresses(0).ToString.Length > 6 Then Return True
                End If
            End If
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Activation path: checks the network, saves settings, builds a fresh provider for the
    ''' selected type, replaces the property with it, and then activates. Exceptions go to an
    ''' ExceptionDialog, and all other outcomes go to ShowActivationResult.
    ''' </summary>
    Private Sub ActivateButton1_Click_1(sender As Object, e As RoutedEventArgs)
        If AvailableNetworksFound = False Then
            System.Windows.MessageBox.Show("There is no network connection available." & vbNewLine &
                            "Please check your network connection and try again.",
                            "License Activation", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Return
        End If

        Dim ex As Exception = Nothing
        Dim result As SolbeLia.Security.ValidationResult = Nothing

        LicenseActivator.SaveRegistry() 'This ensures all changes are saved before user proceeds again.
        ' The selected type is captured before the provider is replaced, because the new provider
        ' must carry the same type forward.
        Dim Tempactivationtype = LicenseActivator.SelectedActivationType

        Try
            If LicenseActivator.SelectedActivationType = ActivationType.LimitedLicense Then
                ' The new provider is chosen from the key already stored in the current provider.
                ' The text box key is applied only afterwards, on the new provider.
                Dim activator As ActivationProvider = ActivationProvider.GetProviderFromKey(LicenseActivator.ActivationKey.Trim)
                ' Set before the assignment below, because assigning LicenseActivator triggers
                ' OnPropertyChanged, which checks the radio button matching this type.
                activator.SelectedActivationType = Tempactivationtype
                LicenseActivator = activator
                LicenseActivator.ActivationKey = ActivationKeyTextBox.Text.Trim
                LicenseActivator.ProxyPassword = PasswordBox1.Password
                result = LicenseActivator.ActivateSingle()
            ElseIf LicenseActivator.SelectedActivationType = ActivationType.RoamingLicense Then
                ' The roaming path takes neither key nor proxy password from the UI; it only
                ' creates the global provider and activates floating.
                Dim activator As ActivationProvider = ActivationProvider.CreateGlobalProvider
                activator.SelectedActivationType = Tempactivationtype
                LicenseActivator = activator
                result = LicenseActivator.ActivateFloating()
            End If
            ' A case-insensitive prefix match replaces the raw bad-host text with a message about
            ' the network and the license manager name.
            If result.Message.StartsWith("badhostexception", StringComparison.InvariantCultureIgnoreCase) Then
                result.Message = "Connecting to Network License Manager failed." & vbNewLine &
                    "Please check your network connection and License Manager Name."
            End If
        Catch actEx As Exception
            Trace.WriteLine(actEx.Message)
            ex = actEx
        End Try


        If ex IsNot Nothing Then
            Dim ed As New ExceptionDialog(ex, ex.Message)
            ed.ShowDialog()
            Return
        Else
            ShowActivationResult(result)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Release path: checks the network, checks DNS for a roaming license with a manager name,
    ''' applies the key and proxy password, then releases. Known error prefixes are mapped to
    ''' friendlier exceptions.
    ''' </summary>
    Private Sub ReleaseLicense_Click(sender As Object, e As RoutedEventArgs)
        If AvailableNetworksFound = False Then
            System.Windows.MessageBox.Show("There is no network connection available." & vbNewLine &
                            "Please check your network connection and try again.",
                            "License Activation", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Return
        End If
        ' The DNS check is skipped for limited licenses and when no license manager name is set.
        If LicenseActivator.SelectedActivationType = ActivationType.RoamingLicense AndAlso
            Not String.IsNullOrEmpty(LicenseActivator.LicenseManagerUrl) Then
            If ConnectedToLicenseManager = False Then
                System.Windows.MessageBox.Show("Connecting to Network License Manager failed." & vbNewLine &
                        "Please check your network connection and License Manager Name.",
                        "License Activation", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Return
            End If
        End If

        LicenseActivator.ActivationKey = ActivationKeyTextBox.Text.Trim

        Dim ex As Exception = Nothing

        Try
            LicenseActivator.ProxyPassword = PasswordBox1.Password
            LicenseActivator.Release()
        Catch releaseEx As Exception
            ' Two case-insensitive prefixes, bad host and communications error, each become a
            ' tailored message; any other exception is shown unchanged.
            If releaseEx.Message.StartsWith("badhostexception", StringComparison.InvariantCultureIgnoreCase) Then
                ex = New Exception("Connecting to Network License Manager failed." & vbNewLine &
                            "Please check your network connection and License Manager Name.")
            ElseIf releaseEx.Message.StartsWith("communications error with", StringComparison.InvariantCultureIgnoreCase) Then
                ex = New Exception("Connecting to Network License Manager failed." & vbNewLine &
                            "Please make sure that Network License Manager is running and restart ObveVik.")
            Else
                ex = releaseEx
            End If
        End Try

        If ex IsNot Nothing Then
            Dim ed As New ExceptionDialog(ex, ex.Message)
            ed.ShowDialog()
            Return
        Else
            ' Settings are saved only after Release returns without throwing.
            LicenseActivator.SaveRegistry()
            ' Called without an exception, so the box shows the success text.
            ShowReleaseResult()
            Return
        End If
    End Sub

    ''' <summary>
    ''' Builds the release message text: a success line, or a failure line followed by the
    ''' exception's message.
    ''' </summary>
    Private Sub ShowReleaseResult(Optional ByVal exception As Exception = Nothing)
        Dim sb As New StringBuilder()

        If exception Is Nothing Then
            sb.AppendLine("License released.")
        Else
            sb.AppendLine("License release failed:")
            sb.Append(exception.Message)
        End If

        System.Windows.MessageBox.Show(sb.ToString(), "License release", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK, MessageBoxOptions.None)
    End Sub

    ''' <summary>
    ''' Valid alone chooses between the success text and the failure text with the provider's
    ''' message.
    ''' </summary>
    Private Sub ShowActivationResult(ByVal result As SolbeLia.Security.ValidationResult)
        Dim sb As New StringBuilder()

        If result.Valid Then
            sb.AppendLine("License activated.")
        Else
            sb.AppendLine("License activation failed:")
            sb.Append(result.Message)
        End If

        System.Windows.MessageBox.Show(sb.ToString(), "License activation", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK, MessageBoxOptions.None)
    End Sub

    ''' <summary>
    ''' The radio buttons write the type into the provider, while OnPropertyChanged and
    ''' UserControl_Loaded carry it back to the buttons.
    ''' </summary>
    Private Sub InternetActivationRadioButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        LicenseActivator.SelectedActivationType = ActivationType.LimitedLicense
    End Sub

    Private Sub FloatingActivationRadioButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        LicenseActivator.SelectedActivationType = ActivationType.RoamingLicense
    End Sub

    ''' <summary>
    ''' Reacts only to LicenseActivator, which WPF raises when a different provider object is
    ''' assigned, not when fields inside the same provider change.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.[Property].Name = "LicenseActivator" Then
            ' Activation types other than these two leave both radio buttons as they are.
            If LicenseActivator.SelectedActivationType = ActivationType.LimitedLicense Then
                InternetActivationRadioButton.IsChecked = True
            ElseIf LicenseActivator.SelectedActivationType = ActivationType.RoamingLicense Then
                FloatingActivationRadioButton.IsChecked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same radio-button sync as OnPropertyChanged when the control is loaded.
    ''' </summary>
    Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If LicenseActivator.SelectedActivationType = ActivationType.LimitedLicense Then
            InternetActivationRadioButton.IsChecked = True
        ElseIf LicenseActivator.SelectedActivationType = ActivationType.RoamingLicense Then
            FloatingActivationRadioButton.IsChecked = True
        End If
    End Sub


    ''' <summary>
    ''' On the UI thread, the value is read directly. On any other thread, Dispatcher.Invoke re-runs
    ''' this function on the UI thread and blocks until it returns the value.
    ''' </summary>
    Private Function GetLicenseActivator() As SolbeLia.Security.ActivationProvider
        If Me.CheckAccess Then
            Return CType(Me.GetValue(LicenseActivatorProperty), Security.ActivationProvider)
        Else
            Return CType(Me.Dispatcher.Invoke(
                DispatcherPriority.Normal,
                New Func(Of Security.ActivationProvider)(AddressOf GetLicenseActivator)), Security.ActivationProvider)
        End If
    End Function

    ''' <summary>
    ''' Mirrors GetLicenseActivator: on another thread, the call is re-queued on the dispatcher with
    ''' the same value and waits for it to finish.
    ''' </summary>
    Private Sub SetLicenseActivator(value As SolbeLia.Security.ActivationProvider)
        If Me.CheckAccess Then
            Me.SetValue(LicenseActivatorProperty, value)
        Else
            Me.Dispatcher.Invoke(
                DispatcherPriority.Normal,
                New Action(Of SolbeLia.Security.ActivationProvider)(AddressOf SetLicenseActivator), value)
        End If
    End Sub

    ''' <summary>
    ''' Opens the license directory through the shell, but only after confirming that it is set and
    ''' exists on disk.
    ''' </summary>
    Private Sub OpenLicenseFileDirectoryButton_Click(sender As Object, e As RoutedEventArgs)
        If String.IsNullOrEmpty(LicenseActivator.LicenseFileDirectory) Then
            Forms.MessageBox.Show("License file directory not set.")
            Return
        End If
        If IO.Directory.Exists(LicenseActivator.LicenseFileDirectory) = False Then
            Forms.MessageBox.Show("License file directory does not exist.")
            Return
        End If
        Process.Start(LicenseActivator.LicenseFileDirectory)
    End Sub

    ''' <summary>
    ''' Preselects the current directory only if it exists. Cancelling the dialog leaves the
    ''' provider's directory unchanged.
    ''' </summary>
    Private Sub ChangeLicenseFileDirectoryButton_Click(sender As Object, e As RoutedEventArgs)
        Using dlg As New Forms.FolderBrowserDialog
            If IO.Directory.Exists(LicenseActivator.LicenseFileDirectory) Then
                dlg.SelectedPath = LicenseActivator.LicenseFileDirectory
            End If
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                LicenseActivator.LicenseFileDirectory = dlg.SelectedPath
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Borrow path: when not already roaming, asks for a number of days between 1 and 180. It then
    ''' requires a network and a resolvable license manager before calling Roam.
    ''' </summary>
    Private Sub BorrowLicenseButton_Click(sender As Object, e As RoutedEventArgs)
        ' Stays 1 when the license is already roaming, because no duration is asked for in that
        ' case.
        Dim Days As Integer = 1

        If LicenseActivator.IsRoaming = False Then
            Dim RoamingDurationWindow As New RoamingDurationWindow
            RoamingDurationWindow.ShowDialog()
            ' DialogResult is nullable; only an explicit False counts as cancel here.
            If RoamingDurationWindow.DialogResult = False Then
                Return
            Else
                Days = RoamingDurationWindow.RoamingDays
                If Days < 1 Then
                    System.Windows.MessageBox.Show("The value cannot be negative or zero.", "ObveVik", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return
                End If
                ' For example, 180 is accepted and 181 is rejected.
                If Days > 180 Then
                    System.Windows.MessageBox.Show("The value cannot be greater than 180.", "ObveVik", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return
                End If
            End If
        End If

        If AvailableNetworksFound = False Then
            System.Windows.MessageBox.Show("There is no network connection available." & vbNewLine &
                            "Please check your network connection and try again.",
                            "License Activation", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Return
        End If

        ' Unlike release, this DNS check is unconditional, regardless of activation type or
        ' whether a manager name is set.
        If ConnectedToLicenseManager = False Then
            System.Windows.MessageBox.Show("Connecting to Network License Manager failed." & vbNewLine &
                    "Please check your network connection and License Manager Name.",
                    "License Activation", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Return
        End If

        Dim ex As Exception

        ' Success shows no message. Failures are mapped like in release but shown in a plain
        ' message box rather than an ExceptionDialog.
        Try
            LicenseActivator.Roam(Days)
        Catch actEx As Exception
            If actEx.Message.StartsWith("badhostexception", StringComparison.InvariantCultureIgnoreCase) Then
                ex = New Exception("Connecting to Network License Manager failed." & vbNewLine &
                        "Please check your network connection and License Manager Name.")
            ElseIf actEx.Message.StartsWith("communications error with", StringComparison.InvariantCultureIgnoreCase) Then
                ex = New Exception("Connecting to Network License Manager failed." & vbNewLine &
                        "Please make sure that Network License Manager is running and restart ObveVik.")
            Else
                ex = actEx
            End If
            System.Windows.MessageBox.Show(ex.Message, "License activation", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK, MessageBoxOptions.None)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the provider's host id on the clipboard as plain text.
    ''' </summary>
    Private Sub Hyperlink_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim dataObj As DataObject = New DataObject(DataFormats.Text, LicenseActivator.HostId)
        Clipboard.SetDataObject(dataObj)
    End Sub


End Class
