Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Keeps a table of execute and can-execute callbacks for each command, so a view model can answer
''' routed commands without its own CommandBinding objects. RegisterCommand fills the table.
''' ExecuteCommand and CanExecuteCommand look the command up and report through the ByRef handled
''' flag whether they owned it, which leaves the caller to decide whether routing continues.
''' </summary>
Public Class CommandSink
    Inherits DependencyObject
    Implements ICommandSink

#Region "Member Variables"

    Private _commandCallbacksToCommandMap As New Dictionary(Of ICommand, CommandCallbacks)

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' A command that is already registered keeps its first callbacks and later registrations are
    ''' ignored, so a caller must unregister before replacing them.
    ''' </summary>
    Public Sub RegisterCommand(command As ICommand, execute As Action(Of Object), canExecute As Predicate(Of Object)) Implements ICommandSink.RegisterCommand
        If (Not Me._commandCallbacksToCommandMap.ContainsKey(command)) Then
            Me._commandCallbacksToCommandMap.Add(command, New CommandCallbacks(execute, canExecute))
        End If
    End Sub

    Public Sub UnregisterCommand(command As ICommand) Implements ICommandSink.UnregisterCommand
        If (Me._commandCallbacksToCommandMap.ContainsKey(command)) Then
            Me._commandCallbacksToCommandMap.Remove(command)
        End If
    End Sub

    ''' <summary>
    ''' Handled is set before the callback runs and is left untouched for an unknown command.
    ''' </summary>
    Public Sub ExecuteCommand(command As ICommand, parameter As Object, ByRef handled As Boolean) Implements ICommandSink.ExecuteCommand
        If (Me._commandCallbacksToCommandMap.ContainsKey(command)) Then
            handled = True
            Me._commandCallbacksToCommandMap(command).Execute.Invoke(parameter)
        End If
    End Sub

    ''' <summary>
    ''' For an unregistered command it returns False and leaves handled as the caller passed it, so
    ''' a caller that starts with False can tell the sink did not answer.
    ''' </summary>
    Public Function CanExecuteCommand(command As ICommand, parameter As Object, ByRef handled As Boolean) As Boolean Implements ICommandSink.CanExecuteCommand
        If (Me._commandCallbacksToCommandMap.ContainsKey(command)) Then
            handled = True
            Return Me._commandCallbacksToCommandMap(command).CanExecute.Invoke(parameter)
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Holds the two delegates stored for each command; the constructor takes execute first, then
    ''' canExecute.
    ''' </summary>
    Private Class CommandCallbacks

        Private _canExecute As Predicate(Of Object)
        Private _execute As Action(Of Object)

        Public Sub New()
        End Sub

        Public Sub New(executeCallback As Action(Of Object), canExecuteCallback As Predicate(Of Object))
            _execute = executeCallback
            _canExecute = canExecuteCallback
        End Sub

        Public Property CanExecute() As Predicate(Of Object)
            Get
                Return _canExecute
            End Get
            Set(value As Predicate(Of Object))
                _canExecute = value
            End Set
        End Property

        Public Property Execute() As Action(Of Object)
            Get
                Return _execute
            End Get
            Set(value As Action(Of Object))
                _execute = value
            End Set
        End Property

    End Class

End Class
