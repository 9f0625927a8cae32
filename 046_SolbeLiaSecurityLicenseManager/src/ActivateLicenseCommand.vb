' Provides a command that opens a modal activation window bound to the shared service presenter,
' and markup extensions that let XAML menu items get activate and release commands. Both
' extensions look up the "ServicePresenter" application resource and wrap it in a new command. If
' anything throws along the way, the exception is swallowed and Nothing is returned.
Imports System.Windows.Markup

''' <summary>
''' Command to activate the license within the License Server agents.
''' </summary>
Public Class ActivateLicenseCommand
    Inherits ServicePresenterCommand

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Activate", "Activate License")
        ' The command is enabled as soon as it is created.
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim activwin As New ActivationWindow()
        ' The dialog binds to the same presenter the command was built with.
        activwin.DataContext = Me.ServicePresenter
        ' ShowDialog blocks here until the activation window closes.
        activwin.ShowDialog()

    End Sub
End Class

Public Class ActivateLicenseExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Command for the Activate menu item.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object

        ' This stays Nothing when the lookup or constructor throws, so the XAML property receives
        ' no command.
        Dim cmd As ActivateLicenseCommand = Nothing
        Try
            Dim p As ServicePresenter = My.Application.Resources("ServicePresenter")
            cmd = New ActivateLicenseCommand(p)

        Catch ex As Exception

        End Try

        Return cmd
    End Function
End Class
Public Class ReleaseLicenseExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Command for the Release menu item.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object

        Dim cmd As ReleaseLicenseCommand = Nothing
        Try
            Dim p As ServicePresenter = My.Application.Resources("ServicePresenter")
            cmd = New ReleaseLicenseCommand(p)

        Catch ex As Exception

        End Try

        Return cmd
    End Function
End Class
