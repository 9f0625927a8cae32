' Variant of item creation that links a child item under a parent item through an item reference,
' returning the reference in Result. It keeps the base flow of Execute, ComposeId and the final
' UpdateItem step and only replaces how the composed id is used. An empty id links the ChildItem
' argument directly, while a non-empty id looks the child up in the table or creates it from
' BomRow. A reference the parent already holds for the same child id is returned as is, without
' running OnItemCreated.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Table Items")>
Public Class CreateItemReference
    Inherits CreateItem

    <Category("Input")>
    <Description("Child item of the item reference to be creatred.")>
    Public Property ChildItem As InArgument(Of IItem) = New VisualBasicValue(Of IItem)("ChildItem")

    <RequiredArgument>
    <Category("Input")>
    <Description("Parent item of the item reference to be creatred.")>
    Public Property ParentItem As InArgument(Of IItem) = New VisualBasicValue(Of IItem)("ParentItem")
    Protected Overrides Sub ValidateProperties(metadata As NativeActivityMetadata)
        ' Relaxes the base rule: a ChildItem expression alone is accepted, because an empty id
        ' selects the child-argument path.
        If (Me.ChildItem Is Nothing OrElse Me.ChildItem.Expression Is Nothing) _
        And (Me.ItemId Is Nothing OrElse Me.ItemId.Expression Is Nothing) _
        And (Me.ComposeId Is Nothing OrElse Me.ComposeId.Handler Is Nothing) Then
            metadata.AddValidationError("Please define either Child property, ItemId property or ComposeId activity.")
        End If
    End Sub

    Protected Overrides Sub OnIdCompleted(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
        ' Unlike the base, an empty id is not an error here; it selects the ChildItem path below.
        Dim id As String = ItemIdBuilder.Get(context).ToString()

        Dim cw As ObveVikImplementation = GetObveVik(context)
        Dim table As ItemGridPresenter = CType(Me.ItemTable.Get(context), ItemGridPresenter)
        If table Is Nothing Then table = CType(cw.CurrentItemTable, ItemGridPresenter)
        Dim parent As Item = CType(Me.ParentItem.Get(context), Item)
        If parent Is Nothing Then Throw New ArgumentException("Failed to create item refernce: parent item is not defined.")
        If String.IsNullOrEmpty(id) Then
            Dim child As Item = CType(Me.ChildItem.Get(context), Item)
            If child Is Nothing Then Throw New InvalidOperationException("Failed to create item reference: child item is null and item id is empty string.")

            ' Refuses the link when IsParentOf reports the child above the parent, since the new
            ' reference would close a cycle.
            If child.IsParentOf(parent) Then
                Throw New InvalidOperationException($"Failed to create item reference {parent.Id}->{child.Id} as it would create circular reference.")
            End If

            ' References are keyed by child id, so repeating the activity for the same pair
            ' returns the existing reference and creates no duplicate.
            If parent.References.ContainsKey(child.Id) Then
                Dim singleSourceReference As ItemReference = parent.References(child.Id)
                Result.Set(context, singleSourceReference)
                OnItemCreatedCompleted(context, Nothing, Nothing)
                Return
            Else
                ' The requested index equals the current reference count, e.g. 3 for a parent that
                ' already has three references.
                Dim requestedIndex As Int32 = parent.References.Count
                Dim refResult As ItemGridPresenter.CreateItemReferenceResult = table.CreateItemReference(Nothing, parent, child, True, requestedIndex, Nothing, Nothing)


                Result.Set(context, refResult.Result)

                If OnItemCreated IsNot Nothing AndAlso OnItemCreated.Handler IsNot Nothing Then
                    Dim arguments As New Dictionary(Of String, Object) From {
                    {"Item", refResult.Result}
                }

                    context.ScheduleDelegate(OnItemCreated, arguments, AddressOf OnItemCreatedCompleted)
                Else
                    OnItemCreatedCompleted(context, Nothing, Nothing)
                End If
                Return

            End If



        Else
            ' BomRow is required on the id path even when the child already exists and the row
            ' would not be used.
            Dim elm As BomRow = CType(Me.BomRow.Get(context), BomRow)

            If elm Is Nothing Then Throw New InvalidOperationException("Failed to create Item reference: BomRow is not defined.")

            Dim child As Item = table.GetItem(id)
            If child Is Nothing Then
                ' The new child is created with False for the table-row flag instead of
                ' CreateTableRow, and its LevelOffset is not set.
                child = table.CreateItem(id, elm, False)
                child.ValueSource = VariableValueSource
                ' This path passes Nothing as the requested index, unlike the other two creation
                ' paths.
                Dim refResult As ItemGridPresenter.CreateItemReferenceResult = table.CreateItemReference(Nothing, parent, child, True, Nothing, Nothing, Nothing)
                Result.Set(context, refResult.Result)
                If OnItemCreated IsNot Nothing AndAlso OnItemCreated.Handler IsNot Nothing Then
                    Dim arguments As New Dictionary(Of String, Object) From {
                        {"Item", refResult.Result}
                    }

                    context.ScheduleDelegate(OnItemCreated, arguments, AddressOf OnItemCreatedCompleted)
                Else
                    OnItemCreatedCompleted(context, Nothing, Nothing)
                End If
                Return

            Else ' item with the same id already exists

                ' Here the existing-reference lookup uses the composed id directly as the key.
                If parent.References.ContainsKey(id) Then
                    Dim singleSourceReference As ItemReference = parent.References(id)
                    Result.Set(context, singleSourceReference)
                    OnItemCreatedCompleted(context, Nothing, Nothing)
                    Return
                Else
                    ' The cycle check runs only for a child that already existed, before a new
                    ' reference to it is created.
                    If child.IsParentOf(parent) Then
                        Throw New InvalidOperationException($"Failed to create item reference {parent.Id}->{child.Id} as it would create circular reference.")
                    End If
                    Dim requestedIndex As Int32 = parent.References.Count
                    Dim refResult As ItemGridPresenter.CreateItemReferenceResult = table.CreateItemReference(Nothing, parent, child, True, requestedIndex, Nothing, Nothing)
                    Result.Set(context, refResult.Result)

                    If OnItemCreated IsNot Nothing AndAlso OnItemCreated.Handler IsNot Nothing Then
                        Dim arguments As New Dictionary(Of String, Object) From {
                    {"Item", refResult.Result}
                }

                        context.ScheduleDelegate(OnItemCreated, arguments, AddressOf OnItemCreatedCompleted)
                    Else
                        OnItemCreatedCompleted(context, Nothing, Nothing)
                    End If
                    Return
                End If
            End If
        End If
    End Sub


End Class
End Namespace
