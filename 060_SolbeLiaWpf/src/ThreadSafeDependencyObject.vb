#Region " Imports "

Imports System.Windows
Imports System.Runtime.CompilerServices
Imports System.Windows.Threading

#End Region ' Imports


''' <summary>
''' Writes property values in the same thread as the dependency object is created.
''' </summary>
''' <remarks>
''' Dispatcher.Invoke() is blocking.
''' </remarks>
Public Class ThreadSafeDependencyObject

    Inherits DependencyObject


#Region " Declarations "

    Private _priority As DispatcherPriority = DispatcherPriority.Normal

#End Region ' Declarations


#Region " Methods "


    ''' <summary>
    ''' Returns the current effective value of s property on this instance.
    ''' This method is thread safe.
    ''' </summary>
    ''' <param name="dp">The property identifier dp of the requested dependency property.</param>
    ''' <returns>Return the current effective value of s property on this instance.</returns>
    Public Overloads Function GetValue(ByVal dp As System.Windows.DependencyProperty) As Object
        ' Overloads hides DependencyObject.GetValue rather than overriding it, so calls
        ' through a DependencyObject reference skip this marshalling. Off the owning thread,
        ' the same method is invoked again on that thread, where this check then passes.
        If Me.CheckAccess() Then
            Return MyBase.GetValue(dp)
        Else
            ' blocking method
            Return Me.Dispatcher.Invoke(Me._priority, New Func(Of DependencyProperty, Object)(AddressOf Me.GetValue), dp)
        End If
    End Function


    ''' <summary>
    ''' Sets the local value of a property only if current thread is user interface thread.
    ''' This method is thread safe.
    ''' </summary>
    ''' <param name="dp">The property identifier of the property for which to set the local value.</param>
    ''' <param name="value">The new local value.</param>
    Public Overloads Sub SetValue(ByVal dp As DependencyProperty, ByVal value As Object)
        ' Same pattern as GetValue: on the owning thread the value is set directly; otherwise
        ' the call is re-invoked there and blocks until it finishes.
        If Me.CheckAccess() Then
            MyBase.SetValue(dp, value)
        Else
            ' blocking method
            Me.Dispatcher.Invoke(Me._priority, New Action(Of DependencyProperty, Object)(AddressOf Me.SetValue), dp, value)
        End If
    End Sub

#End Region ' Methods


#Region " Properties "

    ''' <summary>
    ''' Gets or Sets the dispatcher priority used for invoding.
    ''' </summary>
    Public Property Priority() As DispatcherPriority

        Get
            Return Me._priority
        End Get
        Set(ByVal value As DispatcherPriority)
            Me._priority = value
        End Set

    End Property


#End Region ' Properties


#Region " Statics "

    ''' <summary>
    ''' The delegate is cached so DoEvents does not allocate a new one per call.
    ''' </summary>
    Private Shared _exitFrameCallback As New DispatcherOperationCallback(AddressOf ExitFrame)

    ''' <summary>
    ''' Processes all UI messages currently in the message queue.
    ''' </summary>
    Public Shared Sub DoEvents()

        Dim frame = New DispatcherFrame()
        ' Background priority runs after input and render work, so the frame exits only once
        ' higher-priority queued items have run. This uses the calling thread's dispatcher.
        Dim dispatcherOperation = Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, _exitFrameCallback, frame)
        ' Runs a nested message loop until ExitFrame sets Continue to False.
        Dispatcher.PushFrame(frame)

        If dispatcherOperation.Status <> DispatcherOperationStatus.Completed Then
            ' Stops a still-queued callback from running later against a frame that has
            ' already exited.
            dispatcherOperation.Abort()
        End If

    End Sub

    ''' <summary>
    ''' Stops execution of a nested message loop.
    ''' </summary>
    Private Shared Function ExitFrame(ByVal state As Object) As Object
        Dim dispatcherFrame = DirectCast(state, DispatcherFrame)
        dispatcherFrame.Continue = False
        Return Nothing
    End Function


#End Region ' Statics

End Class
