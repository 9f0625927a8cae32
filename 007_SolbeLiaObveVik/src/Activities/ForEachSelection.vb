' Runs a workflow body once for each current selection of the ObveVik instance. Execute stores an
' enumerator over Selections() in an implementation variable. InternalExecute advances it one step
' per call, scheduling UseSelection with the current item and registering itself as that body's
' completion callback. This repeats until the selections run out or cancellation is requested.
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.Activities.Statements
Imports System.ComponentModel
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("Interact with ObveVik")>
    <ToolboxBitmap(GetType(ForEachSelection), "Refresh_32x32.png")>
    Public Class ForEachSelection
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Pre-built with an argument named Selection and an empty Sequence, so the designer offers
        ''' a Selection variable and the handler is not Nothing unless it is replaced.
        ''' </summary>
        <Browsable(False)>
        Public Property UseSelection As New UsingItemDelegate With {.Item = New DelegateInArgument(Of IItem)("Selection"),
                                                                   .Handler = New Sequence()}

        Private _enumerator As New Variable(Of IEnumerator(Of Item))

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_enumerator)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            If IsCancellationRequested(context) Then
                Return
            End If

            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            Dim obveVik As ObveVikImplementation = GetObveVik(context)

            If obveVik IsNot Nothing Then
                _enumerator.Set(context, obveVik.Selections().GetEnumerator())
                InternalExecute(context, Nothing, Nothing)
            End If

        End Sub

        Private Sub InternalExecute(context As NativeActivityContext,
                                    activity As ActivityInstance,
                                    result As IDictionary(Of String, Object))
            Dim obveVik As ObveVikImplementation = GetObveVik(context)
            Dim enumerator As IEnumerator(Of Item) = _enumerator.Get(context)

            If Not obveVik.IsCancellationRequested AndAlso enumerator.MoveNext() Then
                Dim scheduledDelegateArguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ' The key Item matches UsingItemDelegate.Item, which this activity names
                ' Selection.
                scheduledDelegateArguments("Item") = enumerator.Current
                context.ScheduleDelegate(Me.UseSelection, scheduledDelegateArguments, AddressOf InternalExecute)
            Else
                ' Reached after the last selection, on cancellation, or at once when there are no
                ' selections.
                MyBase.OnCompleted(context, activity)
            End If
        End Sub

    End Class

End Namespace
