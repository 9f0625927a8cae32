' Checks that an integer belongs to a named constant type and passes it through to Value.
' SwConstBrowser lists the entries of the type named by TypeRef. An entry whose value equals
' ValueRef must exist, or the workflow faults. The output equals the input; the activity validates
' the number and does not convert it.
Imports System.Activities
Imports System.Activities.Presentation
Imports System.ComponentModel
Imports System.Linq
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad


Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("SOLIDWORKS Native")>
    <Designer("SolbeLia.ObveVik.Activities.SwConstValueDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SwConstValue
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Constant type
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Constant type")>
        Public Property TypeRef As InArgument(Of String)

        ''' <summary>
        ''' Constant value
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Constant value")>
        Public Property ValueRef As InArgument(Of Integer)

        ''' <summary>
        ''' Output
        ''' </summary>
        <RequiredArgument>
        <Category("Output")>
        <Description("Output for constant value")>
        Public Property Value As OutArgument(Of Integer)


        Protected Overrides Sub Execute(context As NativeActivityContext)
            ' A cancelled run returns before the base Execute, so Value is left unset.
            If IsCancellationRequested(context) Then Return

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim typeRefStr As String = TypeRef.Get(context)
            Dim valueRefInt As Integer = ValueRef.Get(context)

            Dim browser As AssyBrowser = New SwConstBrowser

            ' Each entry value is converted to Int32 before the comparison. For example, a
            ' ValueRef of 3 matches the first entry whose value converts to 3, and any later
            ' duplicates are ignored.
            Dim constOBJ = browser.GetEnumValues(typeRefStr, "").Where(Function(c) Convert.ToInt32(c.Value) = valueRefInt).FirstOrDefault()

            If constOBJ Is Nothing Then
                ' An unknown type name or value stops the workflow here, with both inputs included
                ' in the message.
                Throw New InvalidWorkflowException($"Constant value of {valueRefInt} not found from constant type {typeRefStr}")
            End If


            ' Value receives valueRefInt, not anything read from constOBJ.
            Value.Set(context, valueRefInt)

        End Sub

    End Class

End Namespace
