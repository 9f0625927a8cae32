Imports System.Windows.Markup

''' <summary>
''' Command to add an activation key.
''' </summary>
Public Class AddActivationKeyCommand : Inherits ServicePresenterCommand

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Activate", "Activate License")
        Me.CanExecute = True
    End Sub

    ''' <summary>
    ''' Runs only the base-class step; nothing beyond ServicePresenterCommand.DoExecute happens
    ''' here.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
    End Sub
End Class

Public Class AddActivationKeyExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Command for the add activation key menu item.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object

        Dim cmd As AddActivationKeyCommand = Nothing
        ' A failure while resolving the presenter or building the command yields Nothing,
        ' leaving the menu item without a command.
        Try
            Dim p As ServicePresenter = My.Application.Resources("ServicePresenter")
            cmd = New AddActivationKeyCommand(p)

        Catch ex As Exception

        End Try

        Return cmd
    End Function
End Class
