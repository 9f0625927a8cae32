' Exits the application, first offering to save when the presenter reports unsaved settings.
Imports System.Windows

Public Class CloseCommand
    Inherits ServicePresenterCommand

    Public Sub New(ByVal parent As ServicePresenter)
        MyBase.New(parent, "Exit", "Exit application")
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        If Me.ServicePresenter.HasChangesInSettings Then
            Dim Message As String
            Message = "Settings have been changed." & vbNewLine & "Do you want to save changes?"
            ' Cancel is the default choice. If the user picks Cancel or closes the dialog, neither
            ' branch below runs, so the application keeps running and the changes flag stays set.
            Dim Result As MessageBoxResult = MessageBox.Show(Message, "Warning", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning, MessageBoxResult.Cancel)

            If Result = Windows.MessageBoxResult.No Then
                ' In both exit paths the changes flag is cleared before Shutdown is called.
                Me.ServicePresenter.HasChangesInSettings = False
                My.Application.Shutdown()
            ElseIf Result = Windows.MessageBoxResult.Yes Then
                Me.ServicePresenter.SaveSettings()
                Me.ServicePresenter.HasChangesInSettings = False
                My.Application.Shutdown()
            End If

        Else
            My.Application.Shutdown()
        End If
    End Sub
End Class
