' Writes a value into one variable of a variable source when the activity completes. OnCompleted
' resolves the source, with a DocumentReference turned into a row by ToBomRow. It then looks up
' VariableRef, assigns Value into the slot that ValueSource selects and finishes through the base
' class.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
Public Class SetVariableValueBase
    Inherits StringBuilderActivity

    <RequiredArgument(), Category("Input"), Description("Variable source.")>
    Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")

    <Category("Behavior")>
    <Description("Defines which of the variable values should be returned.")>
    Public Property ValueSource As New InArgument(Of VariableValueSource)() With {.Expression = New Literal(Of VariableValueSource)(VariableValueSource.None)}

    <RequiredArgument(), Category("Input"), Description("Id of the variable section in ObveVik profile.")>
    Public Property VariableRef As InArgument(Of String)

    Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext)
        ' On cancellation the write is skipped, but the base completion still runs.
        If Not GetObveVik(context).IsCancellationRequested Then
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

            If variables IsNot Nothing Then
                Dim proxy = variables(VariableRef.Get(context))
                ' An id the source does not hold is ignored silently instead of raising an error.
                If proxy IsNot Nothing Then
                    Dim valueKind = ValueSource.Get(context)

                    proxy.Value(valueKind) = Value.Get(context)
                End If
            End If
        End If

        MyBase.OnCompleted(context)
    End Sub
End Class
End Namespace
