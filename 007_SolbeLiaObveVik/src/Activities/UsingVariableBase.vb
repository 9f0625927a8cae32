' Looks up one variable by id in a variable source and hands it to an optional child delegate.
' Execute resolves the source and throws a descriptive error if the id is absent. It then either
' completes at once when no handler is set, or schedules the handler with OnCompleted as its
' callback, so completion waits for the body to finish.
Imports System.Activities
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
Public Class UsingVariableBase
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Variable source.")>
    <Description("")>
    Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")

    <Category("Input"), Description("Id of the variable section in ObveVik profile."), RequiredArgument()>
    Public Property VariableRef As InArgument(Of String)

    <Browsable(False)>
    Public Property UseVariable As VariableDelegate

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim implementation = GetObveVik(context)

        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            Exit Sub
        End If

        MyBase.Execute(context)

        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Exit Sub
        End If

        Dim sourceValue = Source.Get(context)

        If sourceValue Is Nothing Then
            Throw New ArgumentException("Variable source is not defined.")
        End If

        Dim variables As IVariableSource
        If TypeOf sourceValue Is DocumentReference Then
            variables = CType(sourceValue, DocumentReference).ToBomRow()
        Else
            variables = CType(sourceValue, IVariableSource)
        End If

        Dim proxy = variables(VariableRef.Get(context))

        If proxy Is Nothing Then
            Dim id As String = VariableRef.Get(context)
            ' The profile is searched only to build a clearer message. The section's parent is
            ' expected to be a VariableGroupSection, and its display name goes into the text.
            Dim section = implementation?.DocumentManagerMode.Application.Profile.Root.FindChild(Of VariableSection)(id)
            If section Is Nothing Then
                Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} not found.")
            Else
                Dim group = CType(section.Parent, VariableGroupSection)

                Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} ({group.DisplayName}\{section.Name}) not found.")
            End If
        End If

        ' A delegate without a handler has no body, so there is nothing to schedule.
        If UseVariable?.Handler Is Nothing Then
            OnCompleted(context)
            Exit Sub
        End If

        Dim arguments As New Dictionary(Of String, Object)
        ' The key matches the Variable argument declared by VariableDelegate.
        arguments.Add("Variable", proxy)
        context.ScheduleDelegate(UseVariable, arguments, AddressOf OnCompleted, Nothing)
    End Sub

End Class
End Namespace
