Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports SolbeLia.ObveVik
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Documents")>
    <ToolboxBitmap(GetType(SaveDocument), "saveHS.png")>
    Public Class SaveDocument
        Inherits DocumentActivity

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim obvevik = Me.GetObveVik(context)

            If obvevik IsNot Nothing Then
                ' A cancelled run returns without calling OnCompleted.
                If obvevik.CancellationToken.IsCancellationRequested Then
                    Return
                End If
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            Dim document_reference = DirectCast(Me.Document.Get(context), DocumentReference)

            ' With no document there is nothing to save, so the activity completes without error.
            If document_reference Is Nothing OrElse document_reference.Document Is Nothing Then
                MyBase.OnCompleted(context)
                Return
            End If

            document_reference.Save()
            MyBase.OnCompleted(context)

        End Sub

    End Class
End Namespace
