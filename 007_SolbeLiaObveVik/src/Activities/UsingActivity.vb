' Resolves activity information through the implementation, by name or else by reference, writes
' it to Result and optionally passes it to a UseResult body under "Activity". When nothing is
' found, it completes without setting Result.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Program Flow")>
Public Class UsingActivity
    Inherits ObveVikActivityBase

    <Category("Input")> <ComponentModel.Description("Name of the subroutine activity to be executed.")>
    Public Property ActivityName As InArgument(Of String)

    <Category("Input")> <ComponentModel.Description("Id of the subroutine activity to be executed.")>
    Public Property ActivityRef As InArgument(Of String)

    <Browsable(True)>
    Public Property Result As OutArgument(Of IActivity)

    <Browsable(False)>
    Public Property UseResult As UseActivityDelegate

    Protected Overrides Sub Execute(context As NativeActivityContext)
        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Exit Sub
        End If

        Dim implementation = GetObveVik(context)
        Dim name = Me.ActivityName.Get(context)
        Dim reference = Me.ActivityRef.Get(context)
        Dim activityInfo As IActivity = Nothing

        ' Name wins. Example: with ActivityName="Print" and ActivityRef="42", only the name lookup
        ' runs and the reference is ignored.
        If Not String.IsNullOrWhiteSpace(name) Then
            activityInfo = implementation.GetActivityInfoByName(name)
        ElseIf Not String.IsNullOrWhiteSpace(reference) Then
            activityInfo = implementation.GetActivityInfoByReference(reference)
        End If

        ' Both inputs blank, or no match, ends the activity here. Result is left unset and
        ' UseResult does not run.
        If activityInfo Is Nothing Then
            OnCompleted(context)
            Exit Sub
        End If

        Result.Set(context, activityInfo)
        If UseResult IsNot Nothing AndAlso UseResult.Handler IsNot Nothing Then
            Dim args = New Dictionary(Of String, Object)()
            ' The key must match the UseResult delegate's argument name.
            args.Add("Activity", activityInfo)
            context.ScheduleDelegate(UseResult, args, AddressOf OnCompleted)
        Else
            OnCompleted(context)
        End If
    End Sub
End Class
End Namespace
