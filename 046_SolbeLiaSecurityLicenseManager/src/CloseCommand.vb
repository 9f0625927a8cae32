Imports System.Windows

''' <summary>
''' CloseCommand class
''' </summary>
''' <remarks></remarks>
Public Class CloseCommand
    Inherits ServicePresenterCommand

    ''' <summary>
    ''' Create a new instace
    ''' </summary>
    ''' <param name="parent">Settings presentation instance</param>
    ''' <remarks></remarks>
    Public Sub New(parent As ServicePresenter)

        MyBase.New(parent, "Exit", "Exit application")
        MyBase.CanExecute = True

    End Sub


    ''' <summary>
    ''' Close the application
    ''' </summary>
    ''' <param name="parameter">Not used</param>
    ''' <remarks></remarks>
    Protected Overrides Sub DoExecute(parameter As Object)

        'With base method
        MyBase.DoExecute(parameter)

        If Me.ServicePresenter.HasChangesInSettings Then

            Dim question As String = "Settings have been changed." & vbCrLf & "Do you want to save changes?"

            ' Cancel is the default button. Cancel, or closing the box, matches neither branch
            ' below, so the application stays open and the changes stay pending.
            Dim messageBoxResult = MessageBox.Show(question, "Warning", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning, MessageBoxResult.Cancel)
            If (messageBoxResult = System.Windows.MessageBoxResult.No) Then

                ' Do not save change  
                Me.ServicePresenter.HasChangesInSettings = False
                My.Application.Shutdown()
            ElseIf (messageBoxResult = System.Windows.MessageBoxResult.Yes) Then

                ' Save changes 
                Me.ServicePresenter.SaveSettings()
                ' The flag is cleared before Shutdown in both branches, so
                ' HasChangesInSettings reports no pending changes during shutdown.
                Me.ServicePresenter.HasChangesInSettings = False
                My.Application.Shutdown()
            End If

        Else

            ' With no pending changes the application exits without asking.
            My.Application.Shutdown()

        End If

    End Sub

End Class
