' Activity that takes the next value from a named number generator in the host and writes it to
' Result. When a string builder is given, it also appends the value to it. It then runs the
' optional UseGeneratedNumber body with the value, or completes directly when no body is set. By
' default the StringBuilder argument is a Visual Basic expression that reads a workflow variable
' named StringBuilder, so an enclosing builder is picked up without explicit binding.
Option Strict On
Option Explicit On

Imports System.Activities
Imports System.Activities.Validation
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

    <Api.ActivityGroup("Interact with ObveVik")>
    <Designer("SolbeLia.ObveVik.Activities.GenerateNumberDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GenerateNumber
        Inherits ObveVikActivityBase

        <RequiredArgument, Category("Input"), Description("Id of the number generator section in the ObveVik profile.")>
        Public Property NumberGeneratorRef() As InArgument(Of String)

        <Category("Input"), Description("StringBuilder into which the new number should be appended.")>
        Public Property StringBuilder() As New InArgument(Of Api.IStringBuilder)(
            New VisualBasicValue(Of Api.IStringBuilder)("StringBuilder"))

        <Category("Output"), Description("Returns the generated number.")>
        Public Property Result() As OutArgument(Of String)

        <Browsable(False)>
        Public Property UseGeneratedNumber() As UseGeneratedNumberDelegate

        Protected Overrides Sub Execute(ByVal context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            ' The cancellation check runs only when a host is found.
            If cw IsNot Nothing AndAlso
                cw.IsCancellationRequested Then
                Exit Sub
            End If

            MyBase.Execute(context)
            If Not Me.IsEnabled.Get(context) Then
                OnCompleted(context)
            Else

                Dim generatorId = Me.NumberGeneratorRef.Get(context)
                ' A null or empty generator id is rejected before the host is asked for a number.
                If String.IsNullOrEmpty(generatorId) Then
                    Throw New ArgumentException("NumberGeneratorRef is not set.")
                End If

                Dim number = cw.GetNextNumber(generatorId)
                Me.Result.Set(context, number)

                Dim builder = Me.StringBuilder.Get(context)
                ' A null builder is allowed, and the number then goes only to Result and the body.
                If builder IsNot Nothing Then
                    builder.Append(number)
                End If

                ' The body runs only when both the delegate and its handler are set. OnCompleted
                ' is the completion callback, so the activity ends after the body finishes.
                If UseGeneratedNumber IsNot Nothing AndAlso
                    UseGeneratedNumber.Handler IsNot Nothing Then
                    Dim data = New Dictionary(Of String, Object)
                    ' The key must match the delegate's GeneratedNumber argument name, because
                    ' arguments are bound by name.
                    data("GeneratedNumber") = number
                    context.ScheduleDelegate(UseGeneratedNumber, data,
                        AddressOf OnCompleted, Nothing)
                Else
                    OnCompleted(context)
                End If
            End If

        End Sub

    End Class

End Namespace
