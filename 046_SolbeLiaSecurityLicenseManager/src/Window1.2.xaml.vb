' Click handlers for the main window's license buttons. Four open ActivationWindow as a modal
' dialog owned by this window, sharing its DataContext and set to one ActivationWindowMode;
' Refresh and Release also pass the LicenseFileWrapper bound to the clicked button. The last opens
' a license file in Notepad.
Imports System.ServiceProcess
Imports System.Windows
Imports System.Windows.Threading
Imports SolbeLia.Security.ServiceManager.LicenseController
Imports SolbeLia.Security.ServiceManager
Imports SolbeLia.Security.Licenses
Imports SolbeLia.Security.Common

Partial Public Class Window1
    Private Sub ActivateLicenseKey_Click(sender As Object, e As RoutedEventArgs)
        Dim activationKeyWindow As New ActivationWindow
        ' The mode is set before ShowDialog so the dialog opens on the right task; ShowDialog
        ' blocks until it closes.
        activationKeyWindow.ActivationWindowMode = ActivationWindowMode.Activate
        activationKeyWindow.Owner = Me
        activationKeyWindow.DataContext = DataContext
        activationKeyWindow.ShowDialog()
    End Sub

    Private Sub Refresh_Click(sender As Object, e As RoutedEventArgs)
        Dim activationKeyWindow As New ActivationWindow
        ' The button's DataContext is its license item; the casts throw if the sender isn't a
        ' Button or its data isn't a LicenseFileWrapper.
        Dim clickedWrapper = CType(CType(sender, System.Windows.Controls.Button).DataContext, LicenseFileWrapper)
        activationKeyWindow.Wrapper = clickedWrapper
        activationKeyWindow.ActivationWindowMode = ActivationWindowMode.Refresh
        activationKeyWindow.Owner = Me
        activationKeyWindow.DataContext = DataContext
        activationKeyWindow.ShowDialog()

    End Sub


    Private Sub Release_Click(sender As Object, e As RoutedEventArgs)
        Dim activationKeyWindow As New ActivationWindow
        Dim clickedWrapper = CType(CType(sender, System.Windows.Controls.Button).DataContext, LicenseFileWrapper)
        activationKeyWindow.Wrapper = clickedWrapper
        activationKeyWindow.ActivationWindowMode = ActivationWindowMode.Release
        activationKeyWindow.Owner = Me
        activationKeyWindow.DataContext = DataContext
        activationKeyWindow.ShowDialog()
    End Sub

    Private Sub ChangeServerPorts_Click(sender As Object, e As RoutedEventArgs)

        Dim activationKeyWindow As New ActivationWindow
        activationKeyWindow.ActivationWindowMode = ActivationWindowMode.ServerPort
        activationKeyWindow.Owner = Me
        activationKeyWindow.DataContext = DataContext
        activationKeyWindow.ShowDialog()

    End Sub

    Private Sub ShowFile_Click(sender As Object, e As RoutedEventArgs)
        Dim wrapper = CType(CType(sender, System.Windows.Controls.Button).DataContext, LicenseFileWrapper)
        Dim notePad As String = "notepad.exe"
        ' Quoting keeps paths with spaces as one argument, e.g. C:\My Licenses\a.lic becomes
        ' "C:\My Licenses\a.lic".
        Dim arg As String = String.Format("""{0}""", wrapper.LicenseFile.FullName)
        Try
            Process.Start(notePad, arg)

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
    End Sub

End Class
