' Runs a child delegate once for each variable of a source, using the ids that the mode's
' classifications list for it. Execute resolves the source and stores it, together with an id
' enumerator, in implementation variables, then calls EnumerateVariable. That method is also the
' completion callback of each scheduled body, so the loop advances one id per callback until the
' ids run out or cancellation is requested.
Imports System.Activities
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
<ActivityGroup("Variables")>
Public Class ForEachVariable
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input"), Description("Variable source whose variables are enumerated.")>
    Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")

    <Browsable(False)>
    Public Property UseVariable As VariableDelegate

    ''' <summary>
    ''' These keep the enumerator and the resolved source per activity instance across callbacks,
    ''' and CacheMetadata must register them before Get and Set can be used.
    ''' </summary>
    Private ReadOnly _enumerator As New Variable(Of IEnumerator(Of String))
    Private ReadOnly _variableSource As New Variable(Of IVariableSource)

    Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)
        metadata.AddImplementationVariable(_enumerator)
        metadata.AddImplementationVariable(_variableSource)
    End Sub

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

        If TypeOf sourceValue Is DocumentReference Then
            _variableSource.Set(context, CType(sourceValue, DocumentReference).ToBomRow())
        Else
            _variableSource.Set(context, CType(sourceValue, IVariableSource))
        End If

        ' The ids are taken from the original source value cast to ISelection, so for this CType
        ' to succeed the source must also implement that interface.
        Dim idSet = implementation.DocumentManagerMode.ModeSection.GetClassifications().GetVariableIdsFor(CType(sourceValue, SolbeLia.Interfaces.Cad.ISelection))
        _enumerator.Set(context, idSet.GetEnumerator())

        ' Starts the loop directly, passing no instance and no result for the first step.
        EnumerateVariable(context, Nothing, Nothing)
    End Sub

    Private Sub EnumerateVariable(context As NativeActivityContext, instance As System.Activities.ActivityInstance, result As IDictionary(Of String, Object))
        Dim enumerator = _enumerator.Get(context)

        If GetObveVik(context).IsCancellationRequested OrElse Not enumerator.MoveNext() Then
            OnCompleted(context)
            Exit Sub
        End If

        Dim proxy = _variableSource.Get(context).Item(enumerator.Current)

        ' An id with no variable in the source is skipped by moving straight on to the next id.
        If proxy Is Nothing Then
            EnumerateVariable(context, instance, result)
            Exit Sub
        End If

        Dim arguments As New Dictionary(Of String, Object)
        ' The key matches the Variable argument declared by VariableDelegate, which is how the
        ' body receives the variable.
        arguments.Add("Variable", proxy)
        context.ScheduleDelegate(UseVariable, arguments, New DelegateCompletionCallback(AddressOf EnumerateVariable), Nothing)
    End Sub
End Class
End Namespace
