Imports System.Activities.Expressions
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

''' <summary>
''' Evaluates if a variable exists in the variable source.
''' </summary>
<ActivityGroup("Variables")>
<Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
Public Class VariableExists
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' (Required) Variable source.
    ''' </summary>
    <Category("Input")>
    <Description("Variable source.")>
    <RequiredArgument>
    Public Property Source As InArgument(Of Api.IVariableSource) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IVariableSource)("ObveVik")

    ''' <summary>
    ''' (Required) Id of variable section in the profile.
    ''' </summary>
    <Category("Input")>
    <Description("Id of variable section in the profile.")>
    Public Property VariableRef As InArgument(Of String)

    ''' <summary>
    ''' Returns True if variable exists in the variable source.
    ''' </summary>
    <Category("Output")>
    <Description("Returns True if variable exists in the variable source.")>
    Public Property Result As OutArgument(Of Boolean)

    ''' <summary>
    ''' A delegate that is invoked to continue the activity after the Result has been evaluated.
    ''' </summary>
    <Browsable(False)>
    Public Property UseResult As VariableExistsDelegate

    ''' <summary>
    ''' Returns without calling OnCompleted or setting Result when cancellation was already
    ''' requested.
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

        Dim _source = Source.Get(context)
        If _source Is Nothing Then
            Throw New ArgumentException("Variable source is not defined.")
        End If

        Dim variableSource As IVariableSource
        ' A DocumentReference is looked up through its BOM row; any other source is queried
        ' directly.
        If TypeOf _source Is DocumentReference Then
            variableSource = DirectCast(_source, DocumentReference).ToBomRow()
        Else
            variableSource = DirectCast(_source, IVariableSource)
        End If

        Dim variableExists As Boolean
        ' A Nothing lookup result counts as absent, so Result is False.
        Dim variable = variableSource(VariableRef.Get(context))
        If variable Is Nothing Then
            variableExists = False
        Else
            variableExists = True
        End If

        Result.Set(context, variableExists)

        ' The dictionary key must equal the VariableExists property name on the delegate, or the
        ' argument is not bound.
        If UseResult IsNot Nothing AndAlso UseResult.Handler IsNot Nothing Then
            'Invoke the UseResult delegate.
            Dim value = New Dictionary(Of String, Object) From {
                {"VariableExists", variableExists}
            }
            ' Passing OnCompleted as the completion callback means this activity finishes only
            ' after the handler finishes.
            context.ScheduleDelegate(UseResult, value, AddressOf OnCompleted)
        Else
            OnCompleted(context)
        End If

    End Sub
End Class

''' <summary>
''' Delegate passed to VariableExists activity that is used to consume the result of the evaluation.
''' </summary>
Public Class VariableExistsDelegate
    Inherits ActivityDelegate

    ''' <summary>
    ''' True if the variable exists.
    ''' </summary>
    Public Property VariableExists As New DelegateInArgument(Of Boolean)

End Class

End Namespace
