' Workflow activities that raise exceptions on purpose, either by constructing one of a given type
' from a message or by throwing an exception object the workflow supplies. Both return without
' throwing when ObveVik-wide cancellation is requested. Both call OnCompleted before checking
' IsEnabled, so a disabled activity completes without raising anything.
Imports System
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.RoutineExecution
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("Exceptions")>
    Public Class ThrowException(Of T As Exception)
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Gets or sets exception message.
        ''' </summary>
        <Category("Input")>
        <Description("Exception message. Optional")>
        Public Property Message As InArgument(Of String)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            ' OnCompleted runs before the enabled check, so completion handling happens on both
            ' the disabled path and the throwing path.
            Me.OnCompleted(context)
            If Not Me.IsEnabled.[Get](context) Then
                Return
            End If
            Dim msg As String = Message.[Get](context)
            ' T needs a public constructor that takes a single String. Otherwise
            ' Activator.CreateInstance throws MissingMethodException instead of an exception of
            ' type T.
            Throw CType(Activator.CreateInstance(GetType(T), New Object() {msg}), T)
        End Sub

    End Class

    <ActivityGroup("Exceptions")>
    Public Class [Throw]
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Gets or sets exception to throw.
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Exception to throw.")>
        Public Property Exception As New InArgument(Of Exception)(New VisualBasicValue(Of Exception)("exception"))

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            Me.OnCompleted(context)
            If Not Me.IsEnabled.Get(context) Then
                Return
            End If
            ' By default the argument reads a variable named exception from the enclosing scope.
            ' If that evaluates to Nothing, an InvalidOperationException is raised instead.
            Dim ex As Exception = Me.Exception.Get(context)
            If ex Is Nothing Then
                Throw New InvalidOperationException("Failed to throw exception: Exception is not set.")
            Else
                ' Throws the supplied instance itself, not a wrapper around it.
                Throw ex
            End If
        End Sub

    End Class
End Namespace
