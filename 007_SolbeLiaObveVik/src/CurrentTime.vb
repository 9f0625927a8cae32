' TimeMeasure runs up to three workflow delegates in a fixed chain, where each step is scheduled
' from the completion callback of the one before, and it finishes by calling OnCompleted. A start
' instant is captured once in an implementation variable and read by every later callback, so all
' steps see the same StartTime. Only the last step also receives the elapsed time. CurrentTime
' adds nothing to its base activity.
Imports Composition = SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik
    Public Class TimeMeasureDelegate
        Inherits System.Activities.ActivityDelegate

        ''' <summary>
        ''' Receives the instant stored in _startTime, which is identical for Begin, Measure and End
        ''' in one run.
        ''' </summary>
        Public Property StartTime As System.Activities.DelegateInArgument(Of DateTime)

    End Class

    Public Class TimeMeasureResultDelegate
        Inherits TimeMeasureDelegate
        ''' <summary>
        ''' Only End gets a value here, because only OnMeasureCompleted adds the "Result" key.
        ''' </summary>
        Public Property Result As System.Activities.DelegateInArgument(Of TimeSpan)
    End Class

    <Composition.Api.ActivityGroup("Time")>
    Public Class TimeMeasure
        Inherits Composition.Api.ActivityBase

        ''' <summary>
        ''' Holds one value per activity instance, so it stays correct across the separate callbacks
        ''' of the chain.
        ''' </summary>
        Private ReadOnly _startTime As New System.Activities.Variable(Of DateTime)

        Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            ' Registering the variable lets the callbacks read and write it through the context; a
            ' variable that is not declared in metadata cannot be used at run time.
            metadata.AddImplementationVariable(_startTime)
        End Sub

        ''' <summary>
        ''' Hidden from the property grid; the three delegates are set in code or by a designer.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Property Begin As TimeMeasureDelegate

        <ComponentModel.Browsable(False)>
        Public Property Measure As TimeMeasureDelegate

        <ComponentModel.Browsable(False)>
        Public Property [End] As TimeMeasureResultDelegate

        ''' <summary>
        ''' A cancelled run exits without completing. A disabled one completes without running any
        ''' step.
        ''' </summary>
        Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
            If IsCancellationRequested(context) Then Exit Sub
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Exit Sub
            End If
            ' Runs Begin, then Measure, then End. A step that is Nothing is skipped straight to
            ' the next one.
            _startTime.Set(context, DateTime.Now)
            If Begin Is Nothing Then
                OnBeginCompleted(context, Nothing, Nothing)
            Else
                Dim arguments As New Dictionary(Of String, Object)
                ' The dictionary keys must match the delegate argument property names, here
                ' StartTime and Result.
                arguments.Add("StartTime", _startTime.Get(context))
                ' Outputs of Begin arrive in the callback's dictionary, but OnBeginCompleted
                ' ignores them.
                context.ScheduleDelegate(Begin, arguments, AddressOf OnBeginCompleted)
            End If
        End Sub

        ''' <summary>
        ''' An override that does not pass control to the next step drops the rest of the chain,
        ''' including the final OnCompleted call.
        ''' </summary>
        Protected Overridable Sub OnBeginCompleted(context As System.Activities.NativeActivityContext, instance As System.Activities.ActivityInstance, result As IDictionary(Of String, Object))
            If Measure Is Nothing Then
                OnMeasureCompleted(context, Nothing, Nothing)
            Else
                Dim arguments As New Dictionary(Of String, Object)
                arguments.Add("StartTime", _startTime.Get(context))
                context.ScheduleDelegate(Measure, arguments, AddressOf OnMeasureCompleted)
            End If
        End Sub

        Protected Overridable Sub OnMeasureCompleted(context As System.Activities.NativeActivityContext, instance As System.Activities.ActivityInstance, result As IDictionary(Of String, Object))
            If [End] Is Nothing Then
                OnEndCompleted(context, Nothing, Nothing)
            Else
                Dim arguments As New Dictionary(Of String, Object)
                arguments.Add("StartTime", _startTime.Get(context))
                ' Measured after Measure finishes, so Result includes Begin as well. For example,
                ' start 10:00:00 and Measure done 10:00:02.5 give 2.5 seconds.
                arguments.Add("Result", DateTime.Now - _startTime.Get(context))
                context.ScheduleDelegate([End], arguments, AddressOf OnEndCompleted)
            End If
        End Sub

        Protected Overridable Sub OnEndCompleted(context As System.Activities.NativeActivityContext, instance As System.Activities.ActivityInstance, result As IDictionary(Of String, Object))
            ' The only path to completion after the steps have run.
            OnCompleted(context)
        End Sub

    End Class

    ''' <summary>
    ''' Declares no members, so all of its behaviour comes from ActivityBase.
    ''' </summary>
    <Composition.Api.ActivityGroup("Time")>
    Public Class CurrentTime
        Inherits Composition.Api.ActivityBase

    End Class

End Namespace
