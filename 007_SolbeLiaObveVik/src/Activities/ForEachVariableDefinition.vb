' Supplies a workflow activity that iterates over variable definitions in an ObveVik profile,
' optionally limited to one variable group. The iteration machinery comes from
' ForEachVariableActivityBase; this class only supplies the enumerator, built from the profile
' obtained through the activity context and the group id.
Option Strict On
Option Explicit On

Imports System.Activities
Imports System.Activities.Validation
Imports System.ComponentModel
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities

    <Api.ActivityGroup("Iterate Variables")>
    <Designer("SolbeLia.ObveVik.Activities.ForEachVariableDefinitionDesigner, SolbeLia.ObveVik.Activities")>
    <ToolboxBitmap(GetType(ForEachVariableDefinition), "Refresh_32x32.png")>
    Public Class ForEachVariableDefinition
        Inherits ForEachVariableActivityBase

        ''' <summary>
        ''' Optional. Left empty, all variables of the profile are iterated regardless of group.
        ''' </summary>
        <Category("Input"), Description("Id of Variable Group section in ObveVik profile.")>
        Public Property VariableGroupRef() As InArgument(Of String)

        ''' <summary>
        ''' Each call builds a fresh enumerator, so no iteration state is kept on the activity
        ''' instance.
        ''' </summary>
        Protected Overrides Function CreateEnumerator(context As System.Activities.NativeActivityContext) As VariableEnumeratorBase
            ' The group id is read from the context at creation time, so each execution uses its
            ' own bound value.
            Return New VariableDefinitionEnumerator(GetObveVik(context), Me.VariableGroupRef.Get(context))
        End Function

    End Class

End Namespace
