' Selects an item in the document from an id string and a type name, both passed to the document
' exactly as given. A missing reference or an unloaded document makes the activity complete
' without selecting anything.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik.Activities
    <Activities.Api.ActivityGroup("Interact with Documents")>
    Public Class SelectById
        Inherits DocumentActivity

        ''' <summary>
        ''' Returns or sets ID of the selection.
        ''' </summary>
        <Category("Input")>
        <Description("ID of the selection.")>
        Public Property SelectionId As New InArgument(Of String)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of String))

        ''' <summary>
        ''' Returns or sets type name of the selection.
        ''' </summary>
        <Category("Input")>
        <Description("Type name of the selection.")>
        Public Property SelectionTypeName As New InArgument(Of String)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of String))

        Protected Overloads Overrides Sub Execute(context As NativeActivityContext)

            Dim obvevik = Me.GetObveVik(context)

            If obvevik IsNot Nothing Then
                If obvevik.CancellationToken.IsCancellationRequested Then
                    Return
                End If
            End If

            ' As in the other document activities, IsEnabled is checked only after the base
            ' Execute has run.
            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            Dim document_reference = DirectCast(Me.Document.Get(context), DocumentReference)

            ' Unlike the save activities, a missing document does not throw; the activity simply
            ' finishes.
            If document_reference Is Nothing OrElse document_reference.Document Is Nothing Then
                MyBase.OnCompleted(context)
                Return
            End If

            Dim selection_id As String = Me.SelectionId.Get(context)
            Dim selection_type_name As String = Me.SelectionTypeName.Get(context)

            ' Neither string is checked here, so Nothing or empty values go straight to the
            ' document's SelectById.
            document_reference.Document.SelectById(selection_id, selection_type_name)
            MyBase.OnCompleted(context)

        End Sub

    End Class
End Namespace
