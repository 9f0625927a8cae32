' Runs, for one BOM row, an item-creation workflow for each item definition of an item table whose
' classification matches that row. Execute checks the inputs, resolves the table and stores an
' enumerator over its definition sections in an implementation variable.
' EnumerateNextItemDefinition then advances that enumerator one section per call. For each match
' it invokes the named workflow synchronously, then either hands the result to the UseResult body,
' whose completion calls back into EnumerateNextItemDefinition, or calls itself directly. The
' activity completes once the sections run out or cancellation is requested.
Imports System.Activities
Imports System.Activities.Statements
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("Items")>
    Public Class CreateItemByClassification
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Defaults to an expression that reads a workflow variable named ItemTable; when that
        ''' yields Nothing, the current item table is used instead.
        ''' </summary>
        <Category("Input"), Description("The item table into which the item should be created.")>
        Public Property ItemTable As InArgument(Of Api.IItemTable) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IItemTable)("ItemTable")

        <RequiredArgument>
        <Category("Input"), Description("BomRow to be passed to CreateItem activity.")>
        Public Property BomRow As InArgument(Of Api.IBomRow)

        <Browsable(False)>
        Public Property UseResult As UsingItemDelegate

        <Category("Behavior"), Description("If set to False, does not create a visible row in the item table.")>
        Public Property CreateTableRow As InArgument(Of Boolean)

        ''' <summary>
        ''' Held in a workflow variable rather than a field, so the position survives between
        ''' scheduled UseResult bodies; it must be registered in CacheMetadata.
        ''' </summary>
        Private _definitionEnumerator As Variable(Of IEnumerator(Of TableItemDefinitionSection)) = New Variable(Of IEnumerator(Of TableItemDefinitionSection))

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationVariable(_definitionEnumerator)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik As ObveVikImplementation = GetObveVik(context)
            If obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            If obveVik IsNot Nothing AndAlso Not obveVik.IsCancellationRequested Then
                ' DirectCast requires the concrete BomRow class; any other IBomRow implementation
                ' raises InvalidCastException here.
                Dim tableBomRow As BomRow = DirectCast(Me.BomRow.Get(context), BomRow)
                If tableBomRow Is Nothing Then
                    Throw New InvalidOperationException("BomRow is not defined.")
                End If

                ' When ItemTable is not set, the current item table of the ObveVik instance is
                ' used.
                Dim itemTable As Api.IItemTable = Me.ItemTable.Get(context)
                If itemTable Is Nothing Then
                    itemTable = obveVik.CurrentItemTable
                End If
                ' The table must be an ItemGridPresenter to reach its definition sections. Count()
                ' enumerates the children once only to catch the empty case, which completes
                ' without scheduling anything.
                Dim enumerable As IEnumerable(Of TableItemDefinitionSection) =
                        DirectCast(itemTable, ItemGridPresenter).ItemTableSection.TableItems.Children.AsEnumerable(Of TableItemDefinitionSection)()

                If enumerable.Count() = 0 Then
                    MyBase.OnCompleted(context)
                    Return
                End If
                _definitionEnumerator.Set(context, enumerable.GetEnumerator())

                EnumerateNextItemDefinition(context, Nothing, Nothing)
            Else
                MyBase.OnCompleted(context)
            End If
        End Sub

        ''' <summary>
        ''' Acts both as the loop step and as UseResult's completion callback, hence the unused
        ''' instance and output parameters. With sections A (no classification) and B
        ''' (classification applies, CreateItemActivity empty), A is skipped and B runs the workflow
        ''' named CreateItem. The call made after B's UseResult body finds no further section and
        ''' completes.
        ''' </summary>
        Public Sub EnumerateNextItemDefinition(context As NativeActivityContext,
                                               instance As ActivityInstance,
                                               output As IDictionary(Of String, Object))
            Dim enumerator As IEnumerator(Of TableItemDefinitionSection) = _definitionEnumerator.Get(context)
            Dim obveVik As ObveVikImplementation = GetObveVik(context)

            ' Resolved again on every step, with the same fallback as Execute, because only the
            ' enumerator is kept between calls.
            Dim itemTable As Api.IItemTable = Me.ItemTable.Get(context)
            If itemTable Is Nothing Then
                itemTable = obveVik.CurrentItemTable
            End If
            If Not IsCancellationRequested(context) AndAlso enumerator.MoveNext() Then
                Dim bomRow As BomRow = DirectCast(Me.BomRow.Get(context), BomRow)
                Dim section As TableItemDefinitionSection = enumerator.Current
                Dim classification As ClassificationSectionBase = section.Classification

                Dim activityName As String = section.Property("CreateItemActivity").Value

                If String.IsNullOrEmpty(activityName) Then
                    activityName = "CreateItem"
                End If

                Dim logger As ClassificationSectionBase.DummyLogger = ClassificationSectionBase.DummyLogger.Instance
                If classification IsNot Nothing AndAlso
                   classification.AppliesTo(bomRow, logger) Then
                    ' A name with no registered helper skips the section.
                    Dim activityHelper As ActivityHelper = obveVik.DocumentManagerMode.Activities(activityName)

                    If activityHelper IsNot Nothing Then
                        Dim args As New Dictionary(Of String, Object)
                        args("ObveVik") = obveVik
                        args("BomRow") = Me.BomRow.Get(context)

                        ' CreateTableRow and ItemTable are passed only when the target
                        ' DynamicActivity declares them, so workflows without those arguments
                        ' accept the same call.
                        Dim dynamicActivity As DynamicActivity = DirectCast(activityHelper.Activity, DynamicActivity)
                        If dynamicActivity.Properties.Contains("CreateTableRow") Then
                            args("CreateTableRow") = CreateTableRow.Get(context)
                        End If

                        If dynamicActivity.Properties.Contains("ItemTable") Then
                            args("ItemTable") = itemTable
                        End If

                        Dim workflow As WorkflowInvoker = New WorkflowInvoker(activityHelper.Activity)

                        ' Invoke runs the child workflow to completion on the current thread; the
                        ' child must produce an output named Result.
                        Dim result As Object = workflow.Invoke(args)("Result")

                        If UseResult?.Handler IsNot Nothing Then
                            Dim delegateArguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                            delegateArguments("Item") = result

                            ' The key Item matches UsingItemDelegate.Item, and the completion
                            ' callback resumes the enumeration.
                            context.ScheduleDelegate(UseResult, delegateArguments, AddressOf EnumerateNextItemDefinition)
                        Else
                            EnumerateNextItemDefinition(context, Nothing, Nothing)
                        End If

                    Else
                        EnumerateNextItemDefinition(context, Nothing, Nothing)
                    End If

                Else
                    EnumerateNextItemDefinition(context, Nothing, Nothing)
                End If
            Else
                MyBase.OnCompleted(context)
            End If
        End Sub
    End Class

End Namespace
