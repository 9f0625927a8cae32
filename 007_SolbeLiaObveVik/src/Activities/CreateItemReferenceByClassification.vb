' Creates item references for a BOM row by walking the item reference definitions of an item table
' and running a named helper workflow for each definition whose classification applies to the row.
' Execute validates the inputs, picks the table, and stores an enumerator over the definitions in
' a workflow variable. EnumerateNext then handles one definition per call. After each created
' item, the optional UseResult delegate is scheduled, and enumeration resumes when it completes.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("Items")>
    Public Class CreateItemReferenceByClassification
        Inherits ObveVikActivityBase


#Region "Arguments"

        ''' <summary>
        ''' Item table into which the item should be created.
        ''' </summary>
        <Category("Input")>
        <Description("Item table into which the item should be created.")>
        Public Property ItemTable As InArgument(Of IItemTable)

        ''' <summary> 
        ''' BomRow to be passed to CreateItemReference activity 
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("BomRow to be passed to CreateItemReference activity.")>
        Public Property BomRow As InArgument(Of IBomRow)

        ''' <summary>
        ''' Parent BomRow to be passed to CreateItemReference activity 
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Parent BomRow to be passed to CreateItemReference activity.")>
        Public Property ParentRow As InArgument(Of IBomRow)

        ''' <summary> Returns the created table item. </summary>
        <Category("Output")>
        <Description("Returns the created table item.")>
        Public Property Result As OutArgument(Of IItem)

        ''' <summary>
        ''' Schedules the given activity delegate for the created table item.
        ''' Useful for creating and selecting an overview sheet drawing.
        ''' </summary>
        ''' <remarks>
        ''' If the handler is empty then nothing happens.
        ''' </remarks>
        <Browsable(False)>
        Public Property UseResult As UsingItemDelegate

#End Region

        ''' <summary>
        ''' Holds the position in the definitions between EnumerateNext calls; because it is a
        ''' workflow variable, it survives while the UseResult delegate runs.
        ''' </summary>
        Private _definitions As New Variable(Of IEnumerator(Of TableItemReferenceDefinitionSection))

        ''' <summary>
        ''' Registering the variable as an implementation variable is what lets Execute and
        ''' EnumerateNext set and read it for each activity instance.
        ''' </summary>
        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_definitions)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw As ObveVikImplementation = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            If cw Is Nothing OrElse cw.IsCancellationRequested Then
                OnCompleted(context)
                Return
            End If

            ' The row must be a BomRow instance; Nothing stops the activity before any definition
            ' is examined.
            If DirectCast(Me.BomRow.Get(context), BomRow) Is Nothing Then
                Throw New InvalidOperationException("BomRow is not defined.")
            End If

            ' An empty ItemTable argument falls back to the item table currently active in
            ' ObveVik; EnumerateNext repeats this same fallback.
            Dim inputItemTable = ItemTable.Get(context)
            If inputItemTable Is Nothing Then
                inputItemTable = cw.CurrentItemTable
            End If

            ' The table must be an ItemGridPresenter; its item reference definition children drive
            ' the loop, and an empty list completes the activity at once.
            Dim definitions = DirectCast(inputItemTable, ItemGridPresenter).ItemTableSection.TableItemReferences.Children.AsEnumerable(Of TableItemReferenceDefinitionSection)()
            If definitions.Count = 0 Then
                OnCompleted(context)
            Else
                _definitions.Set(context, definitions.GetEnumerator)
                EnumerateNext(context, Nothing, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Handles one definition per call and moves on by calling itself, or by being the
        ''' completion callback of UseResult; it ends with OnCompleted once cancellation is
        ''' requested or the enumerator is exhausted.
        ''' </summary>
        Private Sub EnumerateNext(context As NativeActivityContext,
                                  instance As ActivityInstance,
                                  output As IDictionary(Of String, Object))
            Dim cw As ObveVikImplementation = GetObveVik(context)
            Dim definitions = _definitions.Get(context)

            If Not IsCancellationRequested(context) AndAlso definitions.MoveNext Then

                Dim row = DirectCast(Me.BomRow.Get(context), BomRow)
                Dim definition = definitions.Current
                Dim classification = definition.Classification
                ' A definition may name the workflow that creates its item reference; an empty
                ' name falls back to CreateItemReference.
                Dim activityName = definition.[Property]("CreateItemReferenceActivity").Value

                If String.IsNullOrEmpty(activityName) Then
                    activityName = "CreateItemReference"
                End If

                Dim logger = ClassificationSectionBase.DummyLogger.Instance

                ' Definitions without a classification, or whose classification does not apply to
                ' this row, are skipped.
                If classification IsNot Nothing AndAlso classification.AppliesTo(row, logger) Then

                    ' If no activity of that name is registered, the definition is skipped.
                    Dim helper = cw.DocumentManagerMode.Activities(activityName)
                    If helper IsNot Nothing Then
                        Dim _itemtable = ItemTable.Get(context)
                        If _itemtable Is Nothing Then
                            _itemtable = cw.CurrentItemTable
                        End If
                        Dim args As New Dictionary(Of String, Object)
                        args("ObveVik") = cw
                        args("BomRow") = Me.BomRow.Get(context)

                        ' Only arguments that the dynamic activity declares are added, so a helper
                        ' without ItemTable or ParentRow inputs still receives an acceptable
                        ' dictionary.
                        Dim ad As DynamicActivity = DirectCast(helper.Activity, DynamicActivity)
                        If ad.Properties.Contains(NameOf(ItemTable)) Then args(NameOf(ItemTable)) = _itemtable
                        If ad.Properties.Contains(NameOf(ParentRow)) Then args(NameOf(ParentRow)) = ParentRow.Get(context)

                        ' The helper workflow runs synchronously to completion here, inside this
                        ' activity's own execution.
                        Dim invoker As New WorkflowInvoker(helper.Activity)
                        Dim results = invoker.Invoke(args)

                        Dim createdItem = DirectCast(results(NameOf(Result)), ItemReference)

                        ' Result is overwritten for every matching definition, so after the loop
                        ' it holds the item from the last helper that ran, which may be Nothing.
                        Me.Result.Set(context, createdItem)
                        If createdItem IsNot Nothing AndAlso UseResult IsNot Nothing AndAlso UseResult.Handler IsNot Nothing Then
                            Dim d As New Dictionary(Of String, Object)
                            d("Item") = results(NameOf(Result))
                            ' EnumerateNext is the delegate's completion callback, so the next
                            ' definition is handled only after the UseResult handler finishes.
                            context.ScheduleDelegate(UseResult, d, AddressOf EnumerateNext, Nothing)
                            Return
                        End If
                        EnumerateNext(context, instance, output)
                        Exit Sub
                    End If
                End If

                EnumerateNext(context, instance, output)
                Exit Sub
            End If
            OnCompleted(context)
        End Sub

    End Class


End Namespace
