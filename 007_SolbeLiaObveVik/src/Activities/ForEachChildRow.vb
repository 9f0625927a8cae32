' Runs the ChildRow delegate once for each child of the input BomRow, one child at a time, and can
' skip suppressed children. Execute checks the input row and the handler, stores the child
' enumerator in an implementation variable and starts EnumerateNext. EnumerateNext is also the
' delegate's completion callback, so each handler run finishes before the next child is picked.
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities
    <Api.ActivityGroup("Read Document Structure")>
    <ToolboxBitmap(GetType(ForEachChildRow), "Refresh_32x32.png")>
    Public Class ForEachChildRow
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Gets or sets a value indicating whether to enumerate suppressed components.
        ''' </summary>
        <DescriptionAttribute("If set to True, suppressed components are included in the result.")>
        <CategoryAttribute("Behavior")>
        Public Property IncludeSuppressedComponents As InArgument(Of Boolean) = New VisualBasicValue(Of Boolean)("False")

        ''' <summary>
        ''' Gets or sets the row whose child rows are enumerated.
        ''' </summary>
        <DescriptionAttribute("BomRow whosee structure should be enumerated.")>
        <RequiredArgument>
        <CategoryAttribute("Input")>
        Public Property BomRow As InArgument(Of Api.IBomRow) = New VisualBasicValue(Of Api.IBomRow)("BomRow")

        ''' <summary>
        ''' The delegate to process the activity.
        ''' </summary>
        <Browsable(False)>
        Public Property ChildRow As BomRowDelegate

        ''' <summary>
        ''' Metadata caching.
        ''' </summary>
        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_enumerator)
        End Sub

        ''' <summary>
        ''' Executes the activity.
        ''' </summary>
        ''' <param name="context">The execution context.</param>
        Protected Overrides Sub Execute(context As NativeActivityContext)
            ' On cancellation the method returns before any base work or checks.
            If Me.IsCancellationRequested(context) Then
                Return
            End If
            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If


            ' A Nothing row raises ArgumentException, while a missing handler raises
            ' InvalidOperationException.
            Dim parentBomRow = DirectCast(Me.BomRow.Get(context), BomRow)
            If parentBomRow Is Nothing Then
                Throw New ArgumentException("Failed to loop components: BomRow is not set.")
            ElseIf Me.ChildRow Is Nothing OrElse Me.ChildRow.Handler Is Nothing Then
                Throw New InvalidOperationException("Failed to loop child rows: ChildRow delegate is not set.")
            End If

            ' Children are walked through the stored enumerator, one child per callback.
            _enumerator.Set(context, parentBomRow.Children.GetEnumerator)
            EnumerateNext(context, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Enumerates the child rows.
        ''' </summary>
        ''' <param name="context">The execution context.</param>
        ''' <param name="activity">The completion activity instance.</param>
        ''' <param name="output">The completion output.</param>
        Private Sub EnumerateNext(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
            ' The enumerator is read through the non-generic interface, so Current is Object and
            ' is cast to BomRow below.
            Dim e As System.Collections.IEnumerator = _enumerator.Get(context)
            ' Several suppressed children can be skipped within one call. The loop ends only by
            ' scheduling a child, by running out of children, or on cancellation.
            Do While Not Me.IsCancellationRequested(context)
                If e.MoveNext Then
                    ' Or does not short-circuit, so IsSuppressed is read even when suppressed rows
                    ' are included. With the default False, a suppressed child is skipped and the
                    ' next one is tried.
                    If Me.IncludeSuppressedComponents.Get(context) Or Not CType(e.Current, BomRow).IsSuppressed Then
                        Dim arguments = New Dictionary(Of String, Object)
                        arguments.Add("BomRow", e.Current)
                        ' Return keeps it to one scheduled child per call, and the callback
                        ' resumes the loop.
                        context.ScheduleDelegate(Me.ChildRow, arguments, AddressOf Me.EnumerateNext, Nothing)
                        Return
                    Else
                        Continue Do
                    End If
                Else
                    Exit Do
                End If
            Loop
            ' Reached when the children are exhausted or cancellation was requested.
            Me.OnCompleted(context)
        End Sub

        Private ReadOnly _enumerator As New Variable(Of IEnumerator(Of BomRow))
    End Class
End Namespace
