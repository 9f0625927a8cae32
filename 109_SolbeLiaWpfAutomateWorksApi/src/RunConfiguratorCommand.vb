' Specializes ExecuteCommand to open the current project's configurator instead of launching a
' process.
Imports System.Windows

Public Class RunConfiguratorCommand
  Inherits ExecuteCommand


  Friend Sub New(targetObject As FrameworkElement, ByVal canExecute As String)
    ' The path of this assembly serves as the command, with no arguments and no indirection.
    MyBase.New(targetObject, GetType(RunConfiguratorCommand).Assembly.Location, String.Empty, canExecute, False)
  End Sub

  Protected Overrides Sub UpdateCanExecute()
    ' The base result is computed first and then replaced: the command is enabled exactly when a
    ' project presenter is reachable.
    MyBase.UpdateCanExecute()
    If IsInDesignMode = True Then
    Else
      If CheckAccess() = True Then
        If ProjectPresenter Is Nothing Then
          CanExecute = False
        Else
          CanExecute = True
        End If
      Else
        Dispatcher.Invoke(New Action(AddressOf UpdateCanExecute))

      End If
    End If
  End Sub

  Protected Overrides Sub DoExecute(parameter As Object)
    If ProjectPresenter IsNot Nothing Then
      CanExecute = False
      ' The command stays disabled until the configurator calls back.
      ProjectPresenter.RunConfigurator(Sub()
                                         CanExecute = True
                                       End Sub)
    End If
  End Sub

End Class
