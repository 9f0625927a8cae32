' Workflow activity that runs a handler once on the active sheet of a drawing document. The sheet
' is passed wrapped as a DrawingSheet with Index 1, and the activity completes when the handler
' finishes.
Option Explicit On
Option Strict On

Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Drawings")>
    <ToolboxBitmap(GetType(ForEachChildRow), "Refresh_32x32.png")>
    Public Class UsingActiveSheet
        Inherits DocumentActivity

        <Browsable(False)>
        Public Property UseSheet As DrawingSheetDelegate

        Protected Overrides Sub Execute(context As NativeActivityContext)
            If IsCancellationRequested(context) Then
                Return
            End If
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If
            Dim d As DocumentReference = CType(Me.Document.Get(context), DocumentReference)
            If d Is Nothing Then
                Throw New ArgumentException("Failed to enumerate drawing sheets: Document is not set.")
            End If
            ' Documents that are not drawings complete without running the handler.
            If d.DocumentType <> Interfaces.Cad.DocumentType.Drawing Then
                OnCompleted(context)
                Return
            End If
            If UseSheet Is Nothing OrElse UseSheet.Handler Is Nothing Then
                OnCompleted(context)
                Return
            End If
            Dim args As New Dictionary(Of String, Object)
            args("Sheet") = New DrawingSheet(d.Document.ActiveSheet)
            ' Index is fixed at 1, the same value ForEachSheet gives its first sheet.
            args("Index") = 1
            ' OnCompleted serves as the completion callback, so the activity finishes only after
            ' the handler has run.
            context.ScheduleDelegate(Me.UseSheet, args, AddressOf OnCompleted)
        End Sub
    End Class
End Namespace
