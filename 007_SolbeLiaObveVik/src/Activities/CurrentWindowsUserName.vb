' Writes the user name of the account the current thread runs as to Value and optionally passes it
' to a UseValue body under "UserName". Cancellation is checked before the base Execute runs and
' again after it.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Interact with ObveVik")>
Public Class CurrentWindowsUserName
    Inherits ObveVikActivityBase

    <Category("Output")> <ComponentModel.Description("Returns the current Windows user name.")>
    Public Property Value As OutArgument(Of String)

    <Browsable(False)>
    Public Property UseValue As UserNameDelegate

    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim implementation = GetObveVik(context)
        ' If cancellation was already requested, the method returns without running anything,
        ' including OnCompleted.
        If implementation Is Nothing OrElse Not implementation.IsCancellationRequested Then
            MyBase.Execute(context)
            ' The second check catches a cancellation requested during MyBase.Execute. Here Or
            ' evaluates both sides.
            If (implementation IsNot Nothing AndAlso implementation.IsCancellationRequested) Or Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Exit Sub
            End If

            ' Environment.UserName is the user the current thread runs as, not a ObveVik
            ' account.
            Dim userName = Environment.UserName
            Me.Value.Set(context, userName)

            If UseValue IsNot Nothing AndAlso UseValue.Handler IsNot Nothing Then
                Dim args = New Dictionary(Of String, Object)()
                ' The key must match the UseValue delegate's argument name.
                args("UserName") = userName
                context.ScheduleDelegate(UseValue, args, AddressOf OnCompleted)
            Else
                OnCompleted(context)
            End If
        End If
    End Sub
End Class
End Namespace
