Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' Represents an activity to sleep for a period of time.
    ''' </summary>
    ''' <remarks>
    ''' DoEvents is called regularly to avoid hanging the application.
    ''' </remarks>
    <ActivityGroup("Interact with ObveVik")>
    Public Class Sleep
        Inherits ObveVikActivityBase
        <RequiredArgument>
        <Category("Input")>
        <Description("TimeSpan describing how long to sleep.")>
        Public Property TimeSpan As InArgument(Of TimeSpan)
        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)
            If IsEnabled.Get(context) = False Then
                OnCompleted(context)
                Return
            End If

            ' A zero or negative TimeSpan gives a stop time that has already passed, so the loop
            ' is skipped.
            Dim intendedStop As Date = Date.Now + TimeSpan.Get(context)
            While Date.Now < intendedStop
                ' Sleeping in 100 ms slices lets DoEvents run between them, so the total wait can
                ' overrun by up to one slice.
                Threading.Thread.Sleep(100)
                Api.ActivityBase.DoEvents()
            End While

            OnCompleted(context)
        End Sub

    End Class

End Namespace
