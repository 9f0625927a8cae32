' Workflow activity that finds or creates an item in an item table and returns it through Result.
' Execution is a chain of callbacks. Execute seeds a string builder with ItemId and may schedule
' ComposeId to edit it. OnIdCompleted then reads the final id, reuses or creates the item, and
' schedules OnItemCreated only for a newly created item. OnItemCreatedCompleted runs UpdateItem,
' if set, before completing, and the builder lives in an implementation variable so every callback
' sees the same instance.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports System.Activities.Expressions
Imports System.Activities.Statements
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Table Items")>
Public Class CreateItem
    Inherits ObveVikActivityBase

    <Category("Input")>
    <Description("Item table into which the new item should be created.")>
    Public Property ItemTable As InArgument(Of IItemTable)

    <Category("Input")>
    <Description("BomRow from which the new item should be created.")>
    Public Property BomRow As InArgument(Of IBomRow) = New VisualBasicValue(Of IBomRow)("BomRow")

    <Category("Input")>
    <Description("Defines the unique item id.")>
    Public Property ItemId As InArgument(Of String)

    <Category("Input")>
    <Description("Level offset for this item instance.")>
    Public Property LevelOffset As New InArgument(Of Int32)(0)

    <Browsable(False)>
    Public Property ComposeId As StringBuilderDelegate

    <Browsable(False)>
    Public Property OnItemCreated As UsingItemDelegate

    <Browsable(False)>
    Public Property UpdateItem As UsingItemDelegate

    <Category("Output")>
    <Description("Returns the created item.")>
    Public Property Result As OutArgument(Of IItem)

    ''' <summary>
    ''' Carries the id builder across scheduled callbacks; it must be registered in CacheMetadata
    ''' before it can be read or set through a context.
    ''' </summary>
    Protected ReadOnly Property ItemIdBuilder As New Variable(Of Api.IStringBuilder)

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)

        metadata.AddImplementationVariable(Me.ItemIdBuilder)

        ValidateProperties(metadata)
    End Sub

    Protected Overridable Sub ValidateProperties(metadata As NativeActivityMetadata)
        ' Both operands are null-safe through OrElse, so the plain And is harmless; the error is
        ' raised only when neither an ItemId expression nor a ComposeId handler is configured.
        If (Me.ItemId Is Nothing OrElse Me.ItemId.Expression Is Nothing) _
        And (Me.ComposeId Is Nothing OrElse Me.ComposeId.Handler Is Nothing) Then
            metadata.AddValidationError("Please define either ItemId property or ComposeId activity.")
        End If
    End Sub


    <Browsable(False)>
    Public Property ClearClassificationsByDefault As Boolean = False

    <Category("Behavior")>
    <Description("")>
    Public Property CreateTableRow As New InArgument(Of Boolean)(New Literal(Of Boolean)(True))


    <Category("Behavior")>
    <Description("Defines how the new item variables should behave.")>
    Public Property VariableValueSource As VariableValueSource

    Protected Overrides Sub Execute(context As NativeActivityContext)
        ' On cancellation it returns before anything else, scheduling nothing and not calling
        ' OnCompleted.
        If GetObveVik(context).IsCancellationRequested Then Return
        MyBase.Execute(context)
        ' A disabled activity completes without touching any table.
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        ' The ItemId value is only the starting text; ComposeId receives the same builder and may
        ' change it before the id is read.
        Dim initialId As String = Me.ItemId.Get(context)
        Dim sBuilder As New Api.StringBuilder(initialId)
        ItemIdBuilder.Set(context, sBuilder)

        If ComposeId IsNot Nothing AndAlso ComposeId.Handler IsNot Nothing Then
            Dim dictionaryOfArguments As New Dictionary(Of String, Object) From {
                {"StringBuilder", sBuilder}
            }

            ' ScheduleDelegate binds the dictionary to delegate arguments by name, so the key must
            ' match the delegate's argument name.
            context.ScheduleDelegate(ComposeId, dictionaryOfArguments, AddressOf OnIdCompleted)
        Else
            ' Calling the callback directly keeps a single path for both cases.
            OnIdCompleted(context, Nothing, Nothing)
        End If
    End Sub


    Protected Overridable Sub OnIdCompleted(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
        Dim id As String = ItemIdBuilder.Get(context).ToString()
        If String.IsNullOrEmpty(id) Then Throw New InvalidOperationException("Failed to create item: item id is empty string.")
        Dim cw As ObveVikImplementation = GetObveVik(context)
        ' Without a table argument it falls back to the runtime's current item table; either way
        ' the value is cast to ItemGridPresenter.
        Dim table As ItemGridPresenter = CType(Me.ItemTable.Get(context), ItemGridPresenter)
        If table Is Nothing Then table = CType(cw.CurrentItemTable, ItemGridPresenter)

        Dim row As BomRow = CType(Me.BomRow.Get(context), BomRow)
        ' An existing item with the same id is reused: only its LevelOffset is overwritten, while
        ' BomRow, CreateTableRow and VariableValueSource are ignored and OnItemCreated is skipped.
        Dim newItem As Item = table.GetItem(id)
        Dim offset As Integer = Me.LevelOffset.Get(context)
        If newItem Is Nothing Then
            newItem = table.CreateItem(id, row, Me.CreateTableRow.Get(context))
            newItem.LevelOffset = offset
            newItem.ValueSource = VariableValueSource
            Result.Set(context, newItem)

            If OnItemCreated IsNot Nothing AndAlso OnItemCreated.Handler IsNot Nothing Then
                Dim arguments As New Dictionary(Of String, Object) From {
                        {"Item", newItem}
                    }

                context.ScheduleDelegate(OnItemCreated, arguments, AddressOf OnItemCreatedCompleted)

            Else
                OnItemCreatedCompleted(context, Nothing, Nothing)
            End If
        Else
            newItem.LevelOffset = offset
            Result.Set(context, newItem)
            OnItemCreatedCompleted(context, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Common final step for every path here and in derived activities; it passes whatever Result
    ''' holds, created or reused, to UpdateItem.
    ''' </summary>
    Protected Sub OnItemCreatedCompleted(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
        If UpdateItem Is Nothing OrElse UpdateItem.Handler Is Nothing Then
            OnCompleted(context)
        Else
            Dim arguments As New Dictionary(Of String, Object) From {
                    {"Item", Result.Get(context)}
                }
            ' The activity completes only after UpdateItem finishes.
            context.ScheduleDelegate(UpdateItem, arguments, AddressOf OnCompleted)
        End If
    End Sub

End Class
End Namespace
