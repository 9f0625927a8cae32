' Shows a notification whose text starts as Message and can be extended by an optional
' BuildMessage body. Execute wraps the message in a builder stored in an implementation variable.
' It then either schedules BuildMessage with that builder or goes straight to OnCompleted. When
' the body finishes, StringBuilderCompleted also ends in OnCompleted. The overridden OnCompleted
' shows the builder's text, unless the activity is disabled or cancellation was requested, and
' then completes.
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("Interact with ObveVik")>
    <ToolboxBitmap(GetType(ShowNotification), "Notify_32x32.png")>
    Public Class ShowNotification
        Inherits ObveVikActivityBase

        <Category("Input"), Description("Message to show to user as notification.")>
        Public Property Message As InArgument(Of String)
        <Browsable(False)>
        Public Property BuildMessage As StringBuilderDelegate

        ''' <summary>
        ''' Kept per running instance, so the builder passed to BuildMessage is the same one
        ''' OnCompleted reads afterwards.
        ''' </summary>
        Private _builder As Variable(Of Api.StringBuilder) = New Variable(Of Api.StringBuilder)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationVariable(_builder)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik = GetObveVik(context)
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            Dim message As String = Me.Message.Get(context)
            ' Created even when the activity is disabled, so the OnCompleted calls below find a
            ' builder in the variable.
            Dim builder As Api.StringBuilder = New Api.StringBuilder(message)
            _builder.Set(context, builder)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
            ElseIf Me.BuildMessage Is Nothing OrElse Me.BuildMessage.Handler Is Nothing Then
                OnCompleted(context)
            ElseIf obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                OnCompleted(context)
            Else
                Dim Arguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ' The key StringBuilder names the delegate argument that receives the builder.
                Arguments.Add("StringBuilder", builder)
                context.ScheduleDelegate(Me.BuildMessage, Arguments, AddressOf StringBuilderCompleted)
            End If
        End Sub

        Private Sub StringBuilderCompleted(context As NativeActivityContext,
                                           instance As ActivityInstance,
                                           result As IDictionary(Of String, Object))
            Dim builder As Api.StringBuilder = _builder.Get(context)
            Dim obveVik = MyBase.ObveVik.Get(context)

            OnCompleted(context)
        End Sub

        ''' <summary>
        ''' Each path through Execute ends here. A disabled activity completes without showing
        ''' anything, and cancellation suppresses the notification while still completing.
        ''' </summary>
        Protected Overrides Sub OnCompleted(context As NativeActivityContext)
            If Not IsEnabled.Get(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            Dim builder As Api.StringBuilder = _builder.Get(context)
            Dim obveVik As IObveVik = MyBase.ObveVik.Get(context)
            If obveVik IsNot Nothing AndAlso Not obveVik.IsCancellationRequested Then
                obveVik.ShowNotification(builder.ToString())
            End If
            MyBase.OnCompleted(context)
        End Sub

    End Class

End Namespace
