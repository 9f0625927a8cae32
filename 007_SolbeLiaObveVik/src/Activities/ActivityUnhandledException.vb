' Wraps an exception raised while a stack of workflow activities was running, keeping that stack
' and its top activity. The base exception message is built from the stack at construction,
' listing each activity as an indented chain followed by the inner exception's message. Later
' changes to the stored stack show in WorkflowState but not in the message.
Option Strict On
Imports System.Activities
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Text

Namespace SolbeLia.ObveVik.Activities
Public Class ActivityUnhandledException
    Inherits Exception
    Private _workflowState As Stack(Of Activity)
    Private _activity As Activity

    Public Sub New(ByVal workwlowState As Stack(Of Activity), ByVal exception As Exception)
        MyBase.New(ComposeMessage(workwlowState, exception), exception)
        _workflowState = workwlowState
        ' Activity is the top of the stack, or Nothing when the stack is empty; an empty stack
        ' gives a message with only the header line and the inner message.
        _activity = If(workwlowState.Count > 0, workwlowState.Peek(), Nothing)
    End Sub

    Public ReadOnly Property WorkflowState() As Stack(Of Activity)
        Get
            Return _workflowState
        End Get
    End Property

    Public ReadOnly Property Activity() As Activity
        Get
            Return _activity
        End Get
    End Property

    Protected Shared Function ComposeMessage(ByVal workflowState As Stack(Of Activity), ByVal ex As Exception) As String
        Dim sb As New System.Text.StringBuilder
        ' Building a stack from a stack's enumeration flips its order: pushed A, B, C enumerates
        ' as C, B, A, so the copy pops A first. The chain prints A with no dashes, B with one and
        ' C with two.
        Dim reversed As New Stack(Of Activity)(workflowState)

        sb.AppendLine("Exception occured in activity:")
        Dim indent As Integer = 0
        While reversed.Count > 0
            Dim val As Activity = reversed.Pop
            sb.AppendLine(String.Format("{0}{1} ""{2}""", New String("-"c, indent), val.GetType.Name, val.DisplayName))
            indent += 1
        End While

        sb.AppendLine(ex.Message)

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Collects a and each object reached through its non-public instance Parent property, read by
    ''' reflection, until that property gives Nothing; a must not be Nothing, because its type
    ''' supplies the property.
    ''' </summary>
    Private Shared Function GetParents(ByVal a As Activity) As Stack(Of Activity)
        Dim parentProperty As PropertyInfo = a.GetType.GetProperty("Parent", BindingFlags.NonPublic Or BindingFlags.Instance)

        Dim result As New Stack(Of Activity)
        While a IsNot Nothing
            result.Push(a)
            a = CType(parentProperty.GetValue(a), Activity)
        End While

        result.Reverse()
        Return result
    End Function
End Class
End Namespace
