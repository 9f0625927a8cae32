' Handles the main window's events: each license action opens a modal ActivationWindow in the
' matching mode, sharing this window's DataContext and, for per-file actions, the clicked row's
' LicenseFilePresenter. It also opens license files in Notepad and keeps a single diagnostics log
' window that is created on demand and closed with the main window.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports Microsoft.Win32
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports SolbeLia.Security.ServiceManager.LicenseController

Partial Public Class Window1


    ''' <summary>
    ''' Holds the open diagnostics window or Nothing; cleared when it closes so the menu can open a
    ''' new one.
    ''' </summary>
    Private WithEvents _logWindow As DiagnosticsWindow
    Private Sub ActivateLicenseKey_Click(sender As Object, e As RoutedEventArgs)
        Dim activationWindow = New ActivationWindow()
        activationWindow.ActivationWindowMode = ActivationWindowMode.Activate
        activationWindow.Owner = Me
        ' Sharing the DataContext lets the dialog work on the same presenter state.
        activationWindow.DataContext = Me.DataContext
        activationWindow.ShowDialog()
    End Sub
    Private Sub Refresh_Click(sender As Object, e As RoutedEventArgs)
        Dim activationWindow = New ActivationWindow()
        ' The button's DataContext is the row's license file presenter; any other type makes this
        ' cast throw.
        Dim filePresenter = CType(DirectCast(sender, Button).DataContext, LicenseFilePresenter)
        activationWindow.Wrapper = filePresenter
        activationWindow.ActivationWindowMode = ActivationWindowMode.Refresh
        activationWindow.Owner = Me
        activationWindow.DataContext = Me.DataContext
        activationWindow.ShowDialog()

    End Sub
    Private Sub Release_Click(sender As Object, e As RoutedEventArgs)

        Dim activationWindow = New ActivationWindow()

        Dim filePresenter = CType(DirectCast(sender, Button).DataContext, LicenseFilePresenter)
        activationWindow.Wrapper = filePresenter
        activationWindow.ActivationWindowMode = ActivationWindowMode.Release
        activationWindow.Owner = Me
        activationWindow.DataContext = Me.DataContext
        activationWindow.ShowDialog()

    End Sub

    Private Sub ChangeServerPorts_Click(sender As Object, e As RoutedEventArgs)

        Dim activationWindow = New ActivationWindow()
        activationWindow.ActivationWindowMode = ActivationWindowMode.ServerPort

        activationWindow.Owner = Me
        activationWindow.DataContext = Me.DataContext

        activationWindow.ShowDialog()

    End Sub
    Private Sub ShowFile_Click(sender As Object, e As RoutedEventArgs)
        Dim filePresenter = CType(DirectCast(sender, Button).DataContext, LicenseFilePresenter)

        Dim proc = "notepad.exe"
        ' Quotes keep a path with spaces as a single Notepad argument.
        Dim path = String.Format("""{0}""", filePresenter.LicenseFile.FullName)

        Try
            Process.Start(proc, path)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub _logWindow_Closed(sender As Object, e As EventArgs) Handles _logWindow.Closed
        _logWindow = Nothing

    End Sub
    ''' <summary>
    ''' Closing the log window here keeps it from outliving the main window.
    ''' </summary>
    Private Sub Window1_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If _logWindow IsNot Nothing Then
            _logWindow.Close()
            _logWindow = Nothing
        End If
    End Sub

    Private Sub Window1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Trace.WriteLine("User interface window loaded.")
    End Sub

    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        ' Only one log window at a time; clicking while it is open does nothing.
        If _logWindow Is Nothing Then

            _logWindow = New DiagnosticsWindow()
            Dim viewPresenter = New DiagnosticsViewPresenter(Nothing)

            _logWindow.DataContext = viewPresenter
            _logWindow.Show()
        End If
    End Sub


End Class
