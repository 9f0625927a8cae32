Imports System.Activities
Imports System.Activities.Expressions
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports System.Windows.Threading
Imports System.Security.Permissions

''' <summary>
''' Base class for all activities.
''' </summary>
Public MustInherit Class ActivityBase
	Inherits NativeActivity

	''' <summary>
	''' The constructor sets IsEnabled to a literal True, so an activity that never binds it is
	''' enabled.
	''' </summary>
	Public Sub New()
		IsEnabled = New InArgument(Of Boolean)(New Literal(Of Boolean)(True))
	End Sub

	''' <summary>
	''' ObveVik object to access execution report (progress messages) and check for cancellation requests.
	''' </summary>
	<Browsable(False)>
	Public Property ObveVik As InArgument(Of IObveVik) = New VisualBasicValue(Of IObveVik)("ObveVik")

	''' <summary>
	''' Enables or disables this activity.
	''' </summary>
	<Category("Common")>
	<Description("Enables or disables this activity")>
	Public Property IsEnabled As InArgument(Of Boolean)

	''' <summary>
	''' Hidden from the property grid like ObveVik.
	''' </summary>
	<Browsable(False)>
	Public Property Variables As Collection(Of Variable)
		Get
			' The getter never returns Nothing. A Nothing given to the setter is replaced by a
			' new empty collection on the next read.
			If _variables Is Nothing Then _variables = New Collection(Of Variable)
			Return _variables
		End Get
		Set(value As Collection(Of Variable))
			_variables = value
		End Set
	End Property

	''' <summary>
	''' Checks if task cancellation is requested.
	''' </summary>
	Protected ReadOnly Property IsCancellationRequested(context As NativeActivityContext) As Boolean
		Get
			' Without a ObveVik object, cancellation is never reported and the activity
			' keeps running.
			Dim works = Me.ObveVik.Get(context)
			If works IsNot Nothing Then
				Return works.IsCancellationRequested
			Else
				Return False
			End If
		End Get
	End Property

	''' <summary>
	''' Updates status of activity execution.
	''' </summary>
	Protected Overrides Sub Execute(context As NativeActivityContext)
           ' The progress message is sent before ActivityExecuting, so listeners see the running
           ' text first.
           Dim progressMessage = $"Running activity {DisplayName}({Id})"
           Me.SetProgressMessage(context, progressMessage)

           Dim works = Me.ObveVik.Get(context)
           If works IsNot Nothing Then
               works.ActivityExecuting(Me)
           End If
       End Sub

	''' <summary>
	''' Updates status of completed activity and reports progress.
	''' </summary>
	Protected Overridable Overloads Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
           Dim works = Me.ObveVik.Get(context)
           If works IsNot Nothing Then
               ' On cancellation the completion message is skipped, but ActivityCompleted is
               ' still reported.
               If Not works.IsCancellationRequested Then
				Me.SetProgressMessage(context, $"Completed running activity {DisplayName}({Id})")
			End If
               works.ActivityCompleted(Me)
           End If

		' Runs even when no ObveVik object is bound.
		DoEvents()
	End Sub

	''' <summary>
	''' Updates status of completed activity and reports progress.
	''' </summary>
	Protected Overridable Overloads Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance, result As IDictionary(Of String, Object))
		OnCompleted(context, activity)
	End Sub

	''' <summary>
	''' Updates status of completed activity and reports progress.
	''' </summary>
	Protected Overridable Overloads Sub OnCompleted(context As NativeActivityContext)
		' Passes Nothing as the activity instance.
		OnCompleted(context, Nothing)
	End Sub

	''' <summary>
	''' Sets activity progress message.
	''' </summary>
	Protected Sub SetProgressMessage(context As NativeActivityContext, message As String)
           Dim works = Me.ObveVik.Get(context)
           If works IsNot Nothing Then
               works.ReportProgress(message)
           End If
       End Sub

	''' <summary>
	''' Disables calls to DoEvents().
	''' Use in combination with a 'Using' statement to disable calls for a whole iteration.
	''' </summary>
	Public Shared Function DisableDoEvents() As IDisposable
		' The flag is shared by all activities and threads. Nesting is not counted: disposing
		' any disabler re-enables DoEvents.
		Return New DoEventsDisabler()
	End Function

	''' <summary>
	''' Wrapper for calling Application.DoEvents()
	''' </summary>
	<SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
	Protected Shared Sub DoEvents()
		If _doEventsDisabled Then
			Return
		End If

		Try
			' ExitFrame is queued at Background priority, and then a nested frame is pushed.
			' Operations of higher priority, such as input and rendering, run until the
			' Background callback clears Continue.
			Dim frame = New DispatcherFrame()
			Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
			Dispatcher.PushFrame(frame)
		Catch ex As AccessViolationException
		End Try
	End Sub

	Private Class DoEventsDisabler
		Implements IDisposable
		' To detect redundant calls

		Private disposedValue As Boolean

		Friend Sub New()
			_doEventsDisabled = True

		End Sub

		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			' A repeated Dispose changes nothing.
			If Not Me.disposedValue Then
				If disposing Then
					_doEventsDisabled = False
				End If
			End If
			Me.disposedValue = True
		End Sub

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
	End Class

	''' <summary>
	''' Ending the frame makes PushFrame return to DoEvents.
	''' </summary>
	Private Shared Function ExitFrame(f As Object) As Object

		' Stop the dispatcher
		DirectCast(f, DispatcherFrame).[Continue] = False

		Return Nothing
	End Function

	Private Shared _epoch As DateTime
	Private _variables As Collection(Of Variable)
	Private Shared _doEventsDisabled As Boolean
End Class
