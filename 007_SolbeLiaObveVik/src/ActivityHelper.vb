' Provides the common base for workflow activities that run against an ObveVik found on the
' workflow context's resource stack. Each activity takes a translated display name when built and
' reports a timed progress message when executed. When done, it reports completion or
' cancellation, and it forwards faults to the ObveVik's exception dialog. GetCurrentBomrow and
' GetCurrentDocumentReference give subclasses the row or document to work on, and both return
' Nothing once the run is cancelled. After completion the dispatcher is pumped so that queued UI
' work, such as showing progress, can run.
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Logging
Imports System.Activities
Imports System.Security.Permissions
Imports System.Windows.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Diagnostics
Imports System.Xaml.Schema
Imports System.Xaml
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base class for workflow steps. Each step reports its start and completion through the
    ''' ObveVik at the top of the resource stack, when there is one.
    ''' </summary>
    Public MustInherit Class ActivityBase
        Inherits NativeActivity


        ''' <summary>
        ''' Per-instance timer held as an implementation variable. It must be registered in
        ''' CacheMetadata before Get(context) can read it, and it is disposed in OnCompleted.
        ''' </summary>
        Private _timeMeasure As Variable(Of TimeMeasure)

        Public Sub New()
            _timeMeasure = New Variable(Of TimeMeasure)()

            ' Any failure in the translation lookup, including a missing provider registration, is
            ' swallowed, so the activity is still built with its default DisplayName.
            Try

            
             Dim translationProvider = EnterpriseLibraryContainer.Current.GetInstance (of ITranslationProvider)
            If translationProvider IsNot Nothing
            ' The key comes from the runtime type name, so a subclass named CopyFiles looks up
            ' WorkflowActivities.CopyFiles.DisplayName. An empty translation keeps the default
            ' name.
            dim name as string = translationProvider.Translate(string.Format ("WorkflowActivities.{0}.DisplayName", Me.GetType().Name))
            If Not string.IsNullOrEmpty(name)
            Me.DisplayName = name
            End If
            End If
            catch ex as Exception
            end try
         End Sub

        Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            ' Registering the timer as an implementation variable keeps it private to this
            ' activity and gives each running instance its own value.
            metadata.AddImplementationVariable(_timeMeasure)
        End Sub

        Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
            ' The message is prefixed with the milliseconds elapsed since the shared _epoch,
            ' giving text such as 1500.5: Running activity Copy(1.2).
            Dim timeSinceStart As Double = DateTime.UtcNow.Subtract(_epoch).TotalMilliseconds
            Dim message As String = String.Format("{0}: Running activity {1}({2})", timeSinceStart, Me.DisplayName, Me.Id)
            SetProgressMessage(context, message)
        End Sub


        Protected Function GetCurrentBomrow(context As NativeActivityContext) As BomRow

            Dim stacks As New ResourceStacks(context)
            Dim works = stacks.ObveVik.Peek()
            ' A missing ObveVik or a requested cancellation yields Nothing, so callers must check
            ' the result before using it.
            If works Is Nothing OrElse works.CancellationToken.IsCancellationRequested Then
                Return Nothing
            End If
            Dim row = stacks.BomRow.Peek()
            ' With no row on the stack, the step works on a new root row created by the
            ' ObveVik.
            If row Is Nothing Then
                Return works.CreateRootRow()
            End If
            Return row
        End Function


        Protected Function GetCurrentDocumentReference(context As NativeActivityContext) As DocumentReference
            Dim stacks As New ResourceStacks(context)
            Dim works = stacks.ObveVik.Peek()
            If works Is Nothing OrElse works.CancellationToken.IsCancellationRequested Then
                Return Nothing
            End If
            Dim row = stacks.BomRow.Peek()
            If row Is Nothing Then
                ' With no row on the stack, the active document of the document manager mode is
                ' used; otherwise the result is the configuration the top row refers to.
                Return works.DocumentManagerMode.ActiveDocument
            Else
                Return row.ReferencedConfiguration
            End If

        End Function


        Protected Overridable Sub OnCompleted(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)

            ' Nothing is disposed when no timer was stored for this instance.
            Dim time As TimeMeasure = _timeMeasure.Get(context)
            If time IsNot Nothing
            time.Dispose
            End If
            Dim stacks As New ResourceStacks(context)
            Dim works = stacks.ObveVik.Peek()
            If works IsNot Nothing
                ' Cancelled runs only go to the trace output; the progress message is sent only on
                ' normal completion.
                If works.CancellationToken.IsCancellationRequested
                     Trace.WriteLine(String.Format("Activity was cancelled: {0}"  , String.Format ("{0}({1})", Me.DisplayName, Me.Id)) )
                Else
                    SetProgressMessage(context, string.Format ("Completed running activity {0}({1})", Me.DisplayName, Me.Id))
                End If
            End If
            ' Pumping the dispatcher here lets pending UI work, such as showing the progress just
            ' reported, run before the workflow moves on.
            DoEvents()
        End Sub

        Protected Sub SetProgressMessage(ByVal context As NativeActivityContext, ByVal message As String)
            Dim stacks As ResourceStacks = New ResourceStacks(context)
            Dim works = stacks.ObveVik.Peek()
            ' Messages are silently dropped when no ObveVik is on the stack.
            If works IsNot Nothing Then
                works.ReportProgress(message)
            End If
        End Sub

        Protected Overridable Sub FaultHandler(ByVal context As NativeActivityFaultContext, ByVal ex As Exception, ByVal activity As ActivityInstance)
            Dim stacks As New ResourceStacks(context)
            Dim works = stacks.ObveVik.Peek()
            If works IsNot Nothing Then
                ' Without an ObveVik on the stack, this handler does not show the exception
                ' anywhere.
                works.ShowExceptionDialog(ex, activity.Activity)
            End If
        End Sub

         <System.Security.Permissions.SecurityPermission (SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)> Private Sub DoEvents()
            Dim frame = New DispatcherFrame ()
            ' ExitFrame is queued at Background priority, so every waiting dispatcher item of
            ' higher priority runs first. PushFrame then runs a nested loop until ExitFrame clears
            ' Continue.
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback (AddressOf ExitFrame), frame)
            Dispatcher.PushFrame(frame)
        End Sub

        Private Function ExitFrame (ByVal f As Object) As Object
            ' Setting Continue to False ends the nested loop that PushFrame started in DoEvents.
            CType(f, System.Windows.Threading.DispatcherFrame).[Continue]=  False
            Return Nothing
        End Function

        Private Shared _epoch As DateTime
    End Class


End Namespace
