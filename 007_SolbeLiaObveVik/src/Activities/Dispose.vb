' Activity that calls Dispose on the object bound to Disposable and then completes. A Nothing
' value is skipped. When cancellation is requested it returns without completing, and when
' disabled it completes without disposing.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities

''' <summary>
''' Disposes an object.
''' </summary>
<ActivityGroup("Process")>
Public Class Dispose
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Primitives")>
    <Description("Object to dispose.")>
    Public Property Disposable() As InArgument(Of IDisposable)

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)

        If IsCancellationRequested(context) Then
            Return
        End If

        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        Dim disposableObject As IDisposable = Me.Disposable.Get(context)
        ' RequiredArgument only requires the argument to be bound, so the value itself can still
        ' be Nothing at run time.
        If (disposableObject IsNot Nothing) Then
            disposableObject.Dispose()
        End If

        OnCompleted(context)

    End Sub

End Class

End Namespace
