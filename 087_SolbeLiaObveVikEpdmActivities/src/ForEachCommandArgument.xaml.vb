' Loops over the CommandData entries of an EPDM add-in command argument list and runs UseArgument
' once per entry, binding each entry as "Argument". The enumerator lives in an implementation
' variable, so it persists between Execute and the delegate callbacks. InternalExecute advances
' the enumerator and passes itself as the completion callback of each scheduled handler. The loop
' ends, calling OnCompleted, when the entries run out or cancellation is requested.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Xml.Serialization

Imports SolbeLia.ObveVik.ActivityService
Imports SolbeLia.ObveVik.ActivityService.Interfaces

<Api.ActivityGroup("Interact with EPDM")>
Public Class ForEachCommandArgument
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' Holds the enumerator across handler callbacks, where ordinary locals would be lost between
    ''' scheduling steps.
    ''' </summary>
    Dim _enumerator As New Variable(Of IEnumerator(Of CommandData))

    <RequiredArgument>
    <Category("Input")>
    <Description("Command arguments to enumerate.")>
    Public Property Arguments As New InArgument(Of Api.IEpdmCommandArgumentList) With {.Expression = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IEpdmCommandArgumentList)("CommandArguments")}

    <Browsable(False)>
    Public Property UseArgument As UseCommandArgumentDelegate

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)

        ' Registering the variable is required; without it the runtime rejects the Get and Set
        ' calls on _enumerator.
        metadata.AddImplementationVariable(_enumerator)
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim obveVik = GetObveVik(context)
        If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested() Then
            Return
        End If

        MyBase.Execute(context)

        If IsEnabled.Get(context) = False Then
            OnCompleted(context)
        Else
            ' The argument must be the concrete EpdmAddinCommandArguments; a Nothing value is
            ' reported as an ArgumentException.
            Dim cmdList As EpdmAddinCommandArguments = CType(Me.Arguments.Get(context), EpdmAddinCommandArguments)
            If cmdList Is Nothing Then
                Throw New ArgumentException("Arguments is not set.")
            End If

            Dim enumerator = cmdList.Arguments.GetEnumerator()
            _enumerator.Set(context, enumerator)

            ' Starts the first step directly, passing Nothing for the instance and output that a
            ' completion callback would normally supply.
            InternalExecute(context, Nothing, Nothing)
        End If
    End Sub

    Private Sub InternalExecute(context As NativeActivityContext,
                                instance As ActivityInstance,
                                output As IDictionary(Of String, Object))

        Dim obveVik = GetObveVik(context)
        Dim enumerator As IEnumerator(Of CommandData) = _enumerator.Get(context)

        ' Cancellation is checked before each advance. With three entries and a cancel raised
        ' during the first handler, the second and third entries are never scheduled.
        If (obveVik Is Nothing OrElse obveVik.IsCancellationRequested = False) AndAlso enumerator.MoveNext() Then
            Dim current = enumerator.Current()

            If Me.UseArgument IsNot Nothing AndAlso Me.UseArgument.Handler IsNot Nothing Then
                Dim variables = New Dictionary(Of String, Object) From {{"Argument", current}}
                context.ScheduleDelegate(Me.UseArgument, variables, AddressOf InternalExecute)
            Else
                ' With no handler, the method calls itself to skip each entry, so the whole list
                ' is drained inside this Execute call.
                InternalExecute(context, Nothing, Nothing)
            End If
        Else
            OnCompleted(context)
        End If
    End Sub

End Class

Public Class UseCommandArgumentDelegate
    Inherits ActivityDelegate

    ''' <summary>
    ''' The property name Argument must match the dictionary key used in InternalExecute.
    ''' </summary>
    Public Property Argument As DelegateInArgument(Of IEpdmCommandArgument)

End Class
