' Adapts an ExpressionPartMenuItemPresenter to WPF's ICommand so a menu item can bind to it:
' executing calls the presenter's Add, and CanExecute reports True for every parameter.
Imports System.Windows.Input

Public Class AddExpressionPartCommand
    Implements System.Windows.Input.ICommand
    Private ReadOnly _p As ExpressionPartMenuItemPresenter

    Public Sub New(p As ExpressionPartMenuItemPresenter)
        _p = p
    End Sub

    Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

    Public Sub Execute(parameter As Object) Implements System.Windows.Input.ICommand.Execute
        _p.Add()
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return True
    End Function
End Class
