' Two workflow activities that read the loaded profile and output a list of variable ids. One gets
' the ids from a classification section's resolved referenced variables, and the other from a
' variable group section's own Variables. Both run the same steps in the same order: a
' cancellation check, the base Execute, the IsEnabled check, an empty list for empty input, a
' lookup that throws when the section is missing, then OnCompleted.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports System.Activities
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Variables")>
<Designer("SolbeLia.ObveVik.Activities.SetClassificationDesigner, SolbeLia.ObveVik.Activities")>
Public Class ClassificationVariableReferences
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' (Required) Id of variable section in the profile.
    ''' </summary>
    <Category("Input")>
    <Description("Id of variable section in the profile.")>
    Public Property ClassificationRef As InArgument(Of String)

    ''' <summary>
    ''' Returns the variable id.
    ''' </summary>
    <Category("Output")>
    <Description("Returns the variable id.")>
    Public Property Result As OutArgument(Of List(Of String))

    ''' <summary>
    ''' The cancellation check comes before MyBase.Execute, so a cancelled run skips the base logic
    ''' and returns without calling OnCompleted.
    ''' </summary>
    Protected Overrides Sub Execute(context As NativeActivityContext)

        Dim obveVik = GetObveVik(context)
        If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
            Return
        End If

        MyBase.Execute(context)

        ' A disabled activity completes without assigning Result.
        If IsEnabled.Get(context) = False Then
            OnCompleted(context)
            Return
        End If

        ' A null or empty id produces an empty list instead of an error, and no profile lookup is
        ' attempted.
        If String.IsNullOrEmpty(ClassificationRef.Get(context)) Then
            Result.Set(context, New List(Of String))
            OnCompleted(context)
            Return
        End If

        ' The id is looked up among the profile root's Modes, not among its Variables.
        Dim classificationsection = obveVik.DocumentManagerMode.Application.Profile.Root.Modes.FindChild(Of ClassificationSection)(ClassificationRef.Get(context))
        If classificationsection Is Nothing Then
            Throw New InvalidOperationException("Failed to get classification definition: classification not found.")
        End If
        ' The classification's variables are resolved through its references rather than read from
        ' a plain list.
        Dim vars = classificationsection.ResolveReferencedVariables()

        Dim result2 As List(Of String) = New List(Of String)
        ' Ids are copied in enumeration order, and any duplicates are kept.
        result2.AddRange(vars.Select(Function(v) v.Id))
        Result.Set(context, result2)

        OnCompleted(context)
    End Sub

End Class

<ActivityGroupAttribute("Variables")>
<Designer("SolbeLia.ObveVik.Activities.UsingVariableGroupDesigner, SolbeLia.ObveVik.Activities")>
Public Class VariableGroupVariableReferences
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' (Required) Id of variable section in the profile.
    ''' </summary>
    <Category("Input")>
    <Description("Id of variable section in the profile.")>
    Public Property VariableGroupRef As InArgument(Of String)

    ''' <summary>
    ''' Returns the variable id.
    ''' </summary>
    <Category("Output")>
    <Description("Returns the variable id.")>
    Public Property Result As OutArgument(Of List(Of String))

    Protected Overrides Sub Execute(context As NativeActivityContext)

        Dim obveVik = GetObveVik(context)
        If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
            Return
        End If

        MyBase.Execute(context)

        If IsEnabled.Get(context) = False Then
            OnCompleted(context)
            Return
        End If

        Dim varId = VariableGroupRef.Get(context)
        If String.IsNullOrEmpty(varId) Then
            Result.Set(context, New List(Of String))
            OnCompleted(context)
            Return
        End If

        ' Unlike the classification case, this searches Root.Variables and takes the group's
        ' Variables list as it is, with no resolving step.
        Dim variablesection = obveVik.DocumentManagerMode.Application.Profile.Root.Variables.FindChild(Of VariableGroupSection)(varId)
        If variablesection Is Nothing Then
            Throw New InvalidOperationException("Failed to get variable group definition: variable group not found.")
        End If
        Dim vars = variablesection.Variables

        Dim result2 As List(Of String) = New List(Of String)
        result2.AddRange(vars.Select(Function(v) v.Id))
        Result.Set(context, result2)

        OnCompleted(context)
    End Sub
End Class
End Namespace
