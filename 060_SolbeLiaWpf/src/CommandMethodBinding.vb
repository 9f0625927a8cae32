' Routes a WPF command to methods on any object, found by name through reflection. TargetObject
' supplies the object, and CanExecuteMethodName and ExecuteMethodName name public parameterless
' methods on it. The base class's CanExecute and Executed events trigger a fresh lookup each time
' the command is queried or run. The names and the target must be set before those events fire for
' the lookups to succeed.
Imports System.Windows.Input

Public Class CommandMethodBinding
    Inherits CommandBinding

    Private _canExecuteMethodName As String = String.Empty
    Private _executeMethodName As String = String.Empty
    Private _previewExecuteMethodName As String = String.Empty
    Private _previewCanExecuteMethodName As String = String.Empty

    Sub New()

    End Sub

    ''' <summary>
    ''' With no CanExecute method name the command is always enabled. Otherwise any failed lookup
    ''' returns without setting Handled, so the query keeps routing to other bindings.
    ''' </summary>
    Private Sub CommandMethodBinding_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs) Handles MyBase.CanExecute
        If Me.CanExecuteMethodName Is Nothing OrElse Me.CanExecuteMethodName.Length = 0 Then
            e.CanExecute = True
            e.Handled = True
        Else
            If Me._targetObject Is Nothing Then Return

            ' The empty type array limits the lookup to an overload that takes no parameters.
            Dim canExecuteMi = Me._targetObject.[GetType]().GetMethod(Me._canExecuteMethodName, {})

            If canExecuteMi Is Nothing Then Return
            If canExecuteMi.ReturnType Is Nothing Then Return
            ' Only a method that returns Boolean is invoked, because its result becomes
            ' e.CanExecute.
            If Not canExecuteMi.ReturnType.Equals(GetType(Boolean)) Then Return

            e.CanExecute = CBool(canExecuteMi.Invoke(Me._targetObject, {}))
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Looks up and invokes the named parameterless method on each execution, and discards its
    ''' return value. An empty name, a missing target or a missing method leaves the event
    ''' untouched.
    ''' </summary>
    Private Sub CommandMethodBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs) Handles MyBase.Executed
        Trace.WriteLine(System.Reflection.MethodInfo.GetCurrentMethod().Name)
        If Me._executeMethodName Is Nothing OrElse Me._executeMethodName.Length = 0 Then
            ' There is no execute method, so don't try to invoke one. 
        Else
            If Me._targetObject Is Nothing Then Return

            Dim executeMi = Me._targetObject.[GetType]().GetMethod(Me._executeMethodName, {})

            If executeMi Is Nothing Then Return

            executeMi.Invoke(Me._targetObject, {})
        End If
    End Sub

    Private _targetObject As Object
    Public Property CanExecuteMethodName() As String
        Get
            Return Me._canExecuteMethodName
        End Get
        Set(value As String)
            Me._canExecuteMethodName = value
        End Set
    End Property

    Public Property ExecuteMethodName() As String
        Get
            Return Me._executeMethodName
        End Get
        Set(value As String)
            Me._executeMethodName = value
        End Set
    End Property

    Public Property PreviewExecuteMethodName() As String
        Get
            Return Me._previewExecuteMethodName
        End Get
        Set(value As String)
            Me._previewExecuteMethodName = value
        End Set
    End Property

    Public Property PreviewCanExecuteMethodName() As String
        Get
            Return Me._previewCanExecuteMethodName
        End Get
        Set(value As String)
            Me._previewCanExecuteMethodName = value
        End Set
    End Property

    Public Property TargetObject() As Object
        Get
            Return Me._targetObject
        End Get
        Set(value As Object)
            Me._targetObject = value
        End Set
    End Property
End Class
