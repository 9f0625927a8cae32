' Defines the base of a tree of batch steps, where each step may hold child steps and runs them
' after its own work. Execute takes a step through start, DoExecute, Verify, its children in order
' and then completion, and turns exceptions into a skip, a completion or a failure. The caller's
' three callbacks and the matching events report each change. All steps share one
' BatchProcessExecutionContext, an object store looked up by type or by key, which is pushed
' before children run and popped after. Outcome times are nullable dates, and three of them
' round-trip through XML attributes so a finished run can be reloaded and replayed.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports System.Xml.Serialization
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    Public MustInherit Class BatchProcessStep

        ''' <summary>
        ''' Child steps, run in array order after this step's own work; Nothing or an empty array
        ''' makes this a leaf step.
        ''' </summary>
        Public Property Steps As BatchProcessStep()

        ''' <summary>
        ''' Looked up in the context by type alone, with no key, so every step reading the same
        ''' context gets the same mode object when one is registered.
        ''' </summary>
        Default Public ReadOnly Property Mode(ByVal context As BatchProcessExecutionContext) As BatchMode
            Get
                Return context.GetObject(Of BatchMode)
            End Get
        End Property

        ''' <summary>
        ''' Stored under the fixed key "DocumentContext", so a value set by one step is what later
        ''' steps reading the same context get back.
        ''' </summary>
        Public Property DocumentContext(ByVal context As BatchProcessExecutionContext) As IDocumentContext
            Get
                Return context.GetObject(Of IDocumentContext)("DocumentContext")
            End Get
            Set(ByVal value As IDocumentContext)
                context.SetObject("DocumentContext", value)
            End Set
        End Property

        Public Overridable ReadOnly Property CreatePresenter As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Execute rethrows a caught failure only while this is True, so a step returning False
        ''' lets its parent carry on with the next sibling.
        ''' </summary>
        Public Overridable ReadOnly Property StopOnFailure As Boolean
            Get
                Return True
            End Get
        End Property

        Public Event Started As EventHandler(Of BatchProcessStepEventArgs)
        Public Event Completed As EventHandler(Of BatchProcessStepEventArgs)
        Public Event Skipped As EventHandler(Of BatchProcessStepEventArgs)
        Public Event Failed As EventHandler(Of BatchProcessStepFailedEventArgs)

        ''' <summary>
        ''' Skip time has no XML attribute, unlike start, completion and failure, so a reloaded step
        ''' no longer reports IsSkipped.
        ''' </summary>
        <XmlIgnore>
        Public Property DateStarted As Date?

        <XmlIgnore>
        Public Property DateCompleted As Date?

        <XmlIgnore>
        Public Property DateSkipped As Date?

        <XmlIgnore>
        Public Property DateFailed As Date?

        ''' <summary>
        ''' Both are filled by FailExecution from the caught exception and, having no XmlIgnore, are
        ''' written out with the step.
        ''' </summary>
        Public Property ErrorMessage As String
        Public Property StackTrace As String

        ''' <summary>
        ''' XML form of DateStarted in a fixed invariant pattern with milliseconds; a missing or
        ''' empty attribute reads back as Nothing, and text in any other pattern makes ParseExact
        ''' throw during deserialization.
        ''' </summary>
        <XmlAttribute("Started"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property StartedString As String
            Get
                If Not DateStarted.HasValue Then Return Nothing
                Return DateStarted.Value.ToString("dd.MM.yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    DateStarted = Nothing
                Else
                    DateStarted = Date.ParseExact(value, "dd.MM.yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same pattern and empty-value rule as StartedString, applied to DateCompleted.
        ''' </summary>
        <XmlAttribute("Completed"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property CompletedString As String
            Get
                If Not DateCompleted.HasValue Then Return Nothing
                Return DateCompleted.Value.ToString("dd.MM.yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    DateCompleted = Nothing
                Else
                    DateCompleted = Date.ParseExact(value, "dd.MM.yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same pattern and empty-value rule as StartedString, applied to DateFailed.
        ''' </summary>
        <XmlAttribute("Failed"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property FailedString As String
            Get
                If Not DateFailed.HasValue Then Return Nothing
                Return DateFailed.Value.ToString("dd.MM.yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    DateFailed = Nothing
                Else
                    DateFailed = Date.ParseExact(value, "dd.MM.yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A skipped step also counts as not executed, because SkipExecution sets only DateSkipped.
        ''' </summary>
        Public ReadOnly Property IsNotExecuted As Boolean
            Get
                Return Not IsCompleted AndAlso Not IsFailed
            End Get
        End Property

        Public ReadOnly Property IsCompleted As Boolean
            Get
                Return DateCompleted.HasValue
            End Get
        End Property

        Public ReadOnly Property IsFailed As Boolean
            Get
                Return DateFailed.HasValue
            End Get
        End Property

        Public ReadOnly Property IsSkipped As Boolean
            Get
                Return DateSkipped.HasValue
            End Get
        End Property

        ''' <summary>
        ''' Started is raised before the callback, so event handlers see the step as started before
        ''' the caller's callback runs.
        ''' </summary>
        Protected Sub StartExecution(ByVal context As BatchProcessExecutionContext, ByVal token As CancellationToken, ByVal startCallback As Action(Of BatchProcessStep))
            DateStarted = Date.Now
            ' Task started
            OnStarted(New BatchProcessStepEventArgs(Me))

            ' Make the call-back
            startCallback.Invoke(Me)
        End Sub

        ''' <summary>
        ''' Clearing DateFailed keeps IsCompleted and IsFailed from both being true when a step that
        ''' failed earlier is run again; the callback runs before the Completed event.
        ''' </summary>
        Protected Sub EndExecution(ByVal context As BatchProcessExecutionContext, ByVal token As CancellationToken, ByVal endCallback As Action(Of BatchProcessStep))
            DateCompleted = Date.Now
            DateFailed = Nothing
            ' Make the call-back to complete the command
            endCallback.Invoke(Me)

            ' Task completed
            OnCompleted(New BatchProcessStepEventArgs(Me))
        End Sub

        ''' <summary>
        ''' Skips report through the end callback, so a callback can tell a skip from a completion
        ''' only by IsSkipped; DateSkipped is not cleared by any of these methods.
        ''' </summary>
        Protected Sub SkipExecution(ByVal context As BatchProcessExecutionContext, ByVal token As CancellationToken, ByVal endCallback As Action(Of BatchProcessStep))
            DateSkipped = Date.Now
            ' Make the call-back to complete the command
            endCallback.Invoke(Me)

            ' Task skipped
            OnSkipped(New BatchProcessStepEventArgs(Me))
        End Sub

        Protected Sub FailExecution(ByVal context As BatchProcessExecutionContext, ByVal token As CancellationToken, ByVal failCallback As Action(Of BatchProcessStep), ByVal ex As Exception)
            ' Task failed
            ' Store exception information
            ErrorMessage = ex.Message
            StackTrace = ex.StackTrace
            ' DateCompleted is cleared so a step that completed on an earlier run now reads only
            ' as failed.
            DateFailed = Date.Now
            DateCompleted = Nothing
            ' Make the call-back
            failCallback.Invoke(Me)

            ' Handlers get a new exception built from the message alone, so the original type and
            ' inner exceptions are not passed on; the trace survives only in StackTrace.
            OnFailed(New BatchProcessStepFailedEventArgs(Me, New Exception(ErrorMessage)))
        End Sub

        ''' <summary>
        ''' Runs this step and its subtree. The "DoEvents" action is fetched once and invoked after
        ''' each child returns. A child's rethrown exception lands in this step's Catch, so the
        ''' parent is marked failed too, and the failure climbs as long as each level's
        ''' StopOnFailure is True.
        ''' </summary>
        Public Sub Execute(ByVal context As BatchProcessExecutionContext, ByVal token As CancellationToken, ByVal startCallback As Action(Of BatchProcessStep), ByVal endCallback As Action(Of BatchProcessStep), ByVal failCallback As Action(Of BatchProcessStep))
            Dim doEvents = context.GetObject(Of Action)("DoEvents")
            Try
                ' Replay path: a step with children that already has a completion date, such as
                ' one reloaded from XML, is not run again. Instead each step in its pre-order tree
                ' reports again through the end or fail callback, and steps in neither state
                ' report nothing. A completed leaf step does not take this path and runs again.
                If Steps IsNot Nothing AndAlso Steps.Count > 0 AndAlso IsCompleted Then
                    For Each step_ In EnumerateSteps()
                        If step_.IsCompleted Then
                            endCallback.Invoke(step_)
                        ElseIf step_.IsFailed Then
                            failCallback.Invoke(step_)
                        End If
                    Next
                    Return
                End If

                StartExecution(context, token, startCallback)

                ' Whatever this, Verify or a rethrowing child throws decides the outcome below:
                ' TaskSkippedException means skip, DuplicateTaskException counts as completion,
                ' and anything else is a failure.
                DoExecute(context, token)

                Verify(context)

                If Steps IsNot Nothing Then
                    Try
                        ' Push and Pop bracket the children, and Finally makes Pop run on the
                        ' early cancellation return and on a rethrown child failure as well.
                        context.Push()
                        For Each stepInfo In Steps
                            ' Returning here skips EndExecution, so a cancelled parent gets no
                            ' completion date and stays IsNotExecuted.
                            If token.IsCancellationRequested Then Return

                            stepInfo.Execute(context, token, startCallback, endCallback, failCallback)
                            doEvents.Invoke()
                        Next
                    Finally
                        context.Pop()
                    End Try
                End If

                EndExecution(context, token, endCallback)
            Catch ex As TaskSkippedException
                SkipExecution(context, token, endCallback)
            Catch ex As DuplicateTaskException
                ' A duplicate is recorded as completed: DateCompleted is set and the end callback
                ' and Completed event fire.
                EndExecution(context, token, endCallback)
            Catch ex As Exception
                FailExecution(context, token, failCallback, ex)

                ' With StopOnFailure False the exception is swallowed here, and the caller's loop
                ' moves on to the next sibling.
                If StopOnFailure Then
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Runs after DoExecute and before the children. The base does nothing, and an override can
        ''' throw to choose the outcome just as DoExecute can.
        ''' </summary>
        Public Overridable Sub Verify(ByVal context As BatchProcessExecutionContext)
        End Sub

        ''' <summary>
        ''' The base work only logs the step's ToString through the mode's application, and does
        ''' nothing when no BatchMode is in the context. Overrides call this first.
        ''' </summary>
        Public Overridable Sub DoExecute(ByVal context As BatchProcessExecutionContext, ByVal token As CancellationToken)
            Dim currentMode = context.GetObject(Of BatchMode)
            currentMode?.Application.SubmitInfo(Me, "Executing step: {0}", ToString())
        End Sub

        Protected Overridable Overloads Sub OnStarted(ByVal e As BatchProcessStepEventArgs)
            RaiseEvent Started(Me, e)
        End Sub

        Protected Overridable Overloads Sub OnCompleted(ByVal e As BatchProcessStepEventArgs)
            RaiseEvent Completed(Me, e)
        End Sub

        Protected Overridable Overloads Sub OnFailed(ByVal e As BatchProcessStepFailedEventArgs)
            RaiseEvent Failed(Me, e)
        End Sub

        Protected Overridable Overloads Sub OnSkipped(ByVal e As BatchProcessStepEventArgs)
            RaiseEvent Skipped(Me, e)
        End Sub

        ''' <summary>
        ''' Yields this step, then each child's subtree depth-first in array order; for A with
        ''' children B, which holds C, and D, the order is A, B, C, D.
        ''' </summary>
        Public Iterator Function EnumerateSteps() As IEnumerable(Of BatchProcessStep)
            Yield Me

            If Steps IsNot Nothing Then
                For Each stepInfo In Steps
                    For Each step_ In stepInfo.EnumerateSteps()
                        Yield step_
                    Next
                Next
            End If
        End Function

    End Class
End Namespace
