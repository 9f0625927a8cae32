' Declares inputs for a type name and a method name, plus a string output. Execute performs only
' the shared cancellation and enabled checks, and it completes early only when the activity is
' disabled. It reads neither input and never writes Value.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities


    <ActivityGroup("SOLIDWORKS Native")>
    <Designer("SolbeLia.ObveVik.Activities.SwInvokerDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SwInvoker
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Type name
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Constant type")>
        Public Property TypeRef As InArgument(Of String)

        ''' <summary>
        ''' Method name
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Constant value")>
        Public Property MethodRef As InArgument(Of String)

        ''' <summary>
        ''' Output
        ''' </summary>
        <RequiredArgument>
        <Category("Output")>
        <Description("Output for constant value")>
        Public Property Value As OutArgument(Of String)


        Protected Overrides Sub Execute(context As NativeActivityContext)
            ' A cancelled run returns before the base Execute, matching the other activities.
            If IsCancellationRequested(context) Then Return

            MyBase.Execute(context)

            ' The disabled path is the only path that calls OnCompleted.
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If


        End Sub


    End Class
End Namespace
