Imports System.Activities.Expressions
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

''' <summary>
''' Gets a variable reference.
''' </summary>
<ActivityGroup("Variables")>
<Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
Public Class VariableReference
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' (Required) Id of variable section in the profile.
    ''' </summary>
    <Category("Input")>
    <Description("Id of variable section in the profile.")>
    Public Property VariableRef As InArgument(Of String)

    ''' <summary>
    ''' Returns the variable id.
    ''' </summary>
    <Category("Output")>
    <Description("Returns the variable id.")>
    Public Property Result As OutArgument(Of String)

    ''' <summary>
    ''' A delegate that is invoked to continue the activity after the VariableRef has been evaluated.
    ''' </summary>
    <Browsable(False)>
    Public Property UseReference As VariableReferenceDelegate

    ''' <summary>
    ''' Looks up a variable section by id and outputs the id the profile stores for it.
    ''' </summary>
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

        ' An empty or missing reference gives an empty Result with no lookup and no error, and
        ' UseReference is not invoked.
        If String.IsNullOrEmpty(VariableRef.Get(context)) Then
            Result.Set(context, String.Empty)
            OnCompleted(context)
            Return
        End If

        ' Only the profile's Variables root is searched; a reference that is not found throws
        ' instead of returning empty.
        Dim variableSection = obveVik.DocumentManagerMode.Application.Profile.Root.Variables.FindChild(Of VariableSection)(VariableRef.Get(context))
        If variableSection Is Nothing Then
            Throw New InvalidOperationException("Failed to get variable definition: Variable not found.")
        End If

        ' Result takes the section's Id, not the input string.
        Result.Set(context, variableSection.Id)

        ' The key "VariableRef" must equal the VariableRef property name on
        ' VariableReferenceDelegate so the handler receives the id.
        If UseReference IsNot Nothing AndAlso UseReference.Handler IsNot Nothing Then
            'Invoke the UseReference delegate.
            Dim value = New Dictionary(Of String, Object) From {
                {"VariableRef", variableSection.Id}
            }
            context.ScheduleDelegate(UseReference, value, AddressOf OnCompleted)
        Else
            OnCompleted(context)
        End If

    End Sub

End Class

''' <summary>
''' Resolves a variable name to its id. It follows the same empty-input, not-found and delegate
''' rules as VariableReference.
''' </summary>
<ActivityGroup("Variables")>
Public Class VariableReferenceByName
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' (Required) Name of the variable section in the profile.
    ''' </summary>
    <Category("Input")>
    <Description("Name of the variable section in the profile.")>
    Public Property VariableName As InArgument(Of String)

    ''' <summary>
    ''' Returns the variable id.
    ''' </summary>
    <Category("Output")>
    <Description("Returns the variable id.")>
    Public Property Result As OutArgument(Of String)

    ''' <summary>
    ''' A delegate that is invoked to continue the activity after the VariableRef has been evaluated.
    ''' </summary>
    <Browsable(False)>
    Public Property UseReference As VariableReferenceDelegate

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

        Dim varName = VariableName.Get(context)
        ' An empty name gives an empty Result and skips the lookup.
        If String.IsNullOrEmpty(varName) Then
            Result.Set(context, String.Empty)
            OnCompleted(context)
            Return
        End If

        ' The lookup is by name through FindVariableByName, but the output is still the section
        ' Id.
        Dim variableSection = obveVik.DocumentManagerMode.Application.Profile.Root.Variables.FindVariableByName(varName)
        If variableSection Is Nothing Then
            Throw New InvalidOperationException("Failed to get variable definition: Variable not found.")
        End If

        Result.Set(context, variableSection.Id)

        If UseReference IsNot Nothing AndAlso UseReference.Handler IsNot Nothing Then
            'Invoke the UseReference delegate.
            Dim value = New Dictionary(Of String, Object) From {
                {"VariableRef", variableSection.Id}
            }
            context.ScheduleDelegate(UseReference, value, AddressOf OnCompleted)
        Else
            OnCompleted(context)
        End If

    End Sub
End Class

''' <summary>
''' Delegate passed to the variable reference activities that is used to consume the variable id.
''' </summary>
Public Class VariableReferenceDelegate
    Inherits ActivityDelegate

    ''' <summary>
    ''' VariableRef.
    ''' </summary>
    Public Property VariableRef As DelegateInArgument(Of String)

End Class

End Namespace
