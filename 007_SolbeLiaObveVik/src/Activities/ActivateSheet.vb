' Workflow activity that makes a supplied drawing sheet the active one: unless cancellation was
' requested, it runs the base step, then either completes at once when disabled or calls Activate
' on the sheet before completing.
Option Explicit On
Option Strict On

Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Drawings")>
    <ToolboxBitmap(GetType(ForEachChildRow), "Refresh_32x32.png")>
    Public Class ActivateSheet
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' The default value reads a variable named Sheet in workflow scope, so the argument binds
        ''' without explicit setup where such a variable exists.
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Drawing sheet to activate.")>
        Public Property Sheet As New InArgument(Of IDrawingSheet)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of IDrawingSheet)("Sheet"))

        Protected Overrides Sub Execute(context As NativeActivityContext)
            ' Cancellation returns before OnCompleted, unlike the disabled path.
            If IsCancellationRequested(context) Then
                Return
            End If
            MyBase.Execute(context)
            ' A disabled activity still signals completion so the workflow moves on.
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If
            Dim d As IDrawingSheet = Me.Sheet.Get(context)
            ' A null sheet is an error rather than a no-op.
            If d Is Nothing Then
                Throw New ArgumentException("Failed to enumerate drawing sheets: Document is not set.")
            End If
            d.Activate()
            ' Reached only if Activate returns normally; an exception from it skips completion.
            OnCompleted(context)
        End Sub
    End Class
End Namespace
