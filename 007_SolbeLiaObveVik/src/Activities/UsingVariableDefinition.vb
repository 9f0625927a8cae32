' Activity that finds a variable section by id in the host profile, wraps it in a
' VariableDefinition, and writes it to Result. It then runs the optional UseVariableDefinition
' body with it. The checks run in a fixed order. A disabled activity completes without looking
' anything up. An empty id and a missing host both throw. An id with no matching section throws an
' ArgumentException that names the id.
Option Strict On
Option Explicit On

Imports System.Activities
Imports System.Activities.Validation
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    <Api.ActivityGroup("Variables")>
    <Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
    Public Class UsingVariableDefinition
        Inherits ObveVikActivityBase

        <RequiredArgument, Category("Input"), Description("Id of the variable section in ObveVik profile.")>
        Public Property VariableRef() As InArgument(Of String)

        <Browsable(False)>
        Public Property UseVariableDefinition() As VariableDefinitionDelegate

        <Category("Output"), Description("Returns the variable definition.")>
        Public Property Result() As OutArgument(Of Api.IVariableDefinition)

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            ' Without a host, cancellation cannot be checked, and the missing host is reported
            ' only after the enabled and id checks.
            If cw IsNot Nothing AndAlso
                cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            If Not Me.IsEnabled.Get(context) Then
                OnCompleted(context)
            Else
                Dim id = Me.VariableRef.Get(context)
                If String.IsNullOrEmpty(id) Then
                    Throw New ArgumentException("VariableRef is not defined.")
                End If

                If cw Is Nothing Then
                    Throw New InvalidOperationException("ObveVik host is not available.")
                End If

                ' The lookup searches the profile's Variables root for a child section of type
                ' VariableSection with this id. Nothing means no match.
                Dim section = cw.DocumentManagerMode.Application.Profile.Root.Variables.FindChild(Of VariableSection)(id)
                If section Is Nothing Then
                    Throw New ArgumentException(String.Format("Variable definition with id {0} is not found.", id))
                End If
                ' The wrapper reads the section on each access, so later changes to the section
                ' show through Result.
                Dim definition = New VariableDefinition(section)
                Me.Result.Set(context, definition)

                If Me.UseVariableDefinition IsNot Nothing AndAlso
                Me.UseVariableDefinition.Handler IsNot Nothing Then
                    Dim data = New Dictionary(Of String, Object)
                    ' The key must equal the delegate's VariableDefinition argument name for the
                    ' body to receive the value.
                    data.Add("VariableDefinition", definition)
                    ' OnCompleted is passed as the callback, so the activity completes only after
                    ' the body has run.
                    context.ScheduleDelegate(Me.UseVariableDefinition, data,
                    AddressOf OnCompleted, Nothing)
                Else
                    OnCompleted(context)
                End If
            End If
        End Sub

    End Class

End Namespace
