Imports System.Xml.Linq

''' <summary>
''' Records element adds and removes anywhere under the captured root. Changed and Changing
''' events bubble up from descendants, so the sender is the node actually added or removed, not
''' the root.
''' </summary>
Public Class UndoRedoManager
    Private _rootElement As XElement
    Private _undoStack As New UndoRedoOperationStack
    Private _redoStack As New UndoRedoOperationStack

    ''' <summary>
    ''' The document must already have a root element. The handlers stay bound to this one root.
    ''' </summary>
    Sub New(document As VersionedXmlDocument)
        '
        ' Capture the root element.
        '
        _rootElement = document.Document.Root
        '
        ' Add the event handlers
        '
        AddHandlers()
    End Sub

    ''' <summary>
    ''' Records the edits under <paramref name="rootElement"/>, for example a document's root.
    ''' </summary>
    Sub New(rootElement As XElement)
        _rootElement = rootElement
        AddHandlers()
    End Sub

    Public ReadOnly Property RootElement As XElement
        Get
            Return _rootElement
        End Get
    End Property

    Private Sub AddHandlers()
        AddHandler _rootElement.Changed, AddressOf _rootElement_Changed
        AddHandler _rootElement.Changing, AddressOf _rootElement_Changing
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler _rootElement.Changed, AddressOf _rootElement_Changed
        RemoveHandler _rootElement.Changing, AddressOf _rootElement_Changing
    End Sub

    ''' <summary>
    ''' Does nothing when there is nothing to undo. The popped operation moves to the redo stack
    ''' so Redo can replay it.
    ''' </summary>
    Sub Undo()
        If _undoStack.Count > 0 Then
            '
            ' Pop the operation
            '
            Dim undoRedoOperation As UndoRedoOperation = _undoStack.Pop
            '
            ' Push it on the redo stack
            '
            _redoStack.Push(undoRedoOperation)
            ' Handlers are detached while an operation runs. Otherwise the add or remove it
            ' performs would be recorded as a new action and clear the redo stack. Finally
            ' reattaches them even when the operation throws.
            Try
                ' remove the handlers
                ' so we don't get recursive handling.
                RemoveHandlers()
                '
                ' Undo the operation.
                undoRedoOperation.Undo()
            Catch ex As Exception
                Throw
            Finally
                ' add the handlers back
                AddHandlers()
            End Try
        End If
    End Sub

    Sub Redo()
        If _redoStack.Count > 0 Then
            '
            ' Pop the operation
            '
            Dim undoRedoOperation As UndoRedoOperation = _redoStack.Pop
            '
            ' Push it on the undo stack
            '
            _undoStack.Push(undoRedoOperation)
            ' Same detach and reattach as in Undo, for the same reason.
            Try
                ' remove the handlers
                ' so we don't get recursive handling.
                RemoveHandlers()
                '
                ' Redo the operation.
                undoRedoOperation.ReDo()
            Catch ex As Exception
                Throw
            Finally
                ' add the handlers back
                AddHandlers()
            End Try
        End If
    End Sub

    Public ReadOnly Property CanUndo As Boolean
        Get
            Return _undoStack.Count > 0
        End Get
    End Property

    Public ReadOnly Property CanRedo As Boolean
        Get
            Return _redoStack.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Adds are recorded after the change, once the element has a parent and siblings to
    ''' capture.
    ''' </summary>
    Private Sub _rootElement_Changed(sender As Object, e As XObjectChangeEventArgs)
        '
        ' Handle a change event.
        '
        Select Case e.ObjectChange
            Case XObjectChange.Add
                '
                ' An element has been added to the root.
                '
                Dim addedElement As XElement = TryCast(sender, XElement)
                ' Attributes and text are not XElements and are not recorded.
                If addedElement IsNot Nothing Then
                    '
                    ' Capture it on the undo stack
                    '
                    _undoStack.Push(New ElementAddUndoRedoOperation(addedElement))
                    '
                    ' Any new action clears the redo stack.
                    '
                    _redoStack.Clear()
                End If
            ' Name and value changes push no operation, so they cannot be undone.
            Case XObjectChange.Name
                '
                ' An attribute name was modified.
                '
            Case XObjectChange.Remove
                '
                ' This SHOULD never occur as the change event can't help
                ' us determine which element was removed.
                '
            Case XObjectChange.Value
                '
                ' Something's value has changed but we don't know the element or the old value.
                '
        End Select
    End Sub

    ''' <summary>
    ''' Removes are recorded before the change, while the element still has its parent and
    ''' siblings. After removal they are gone.
    ''' </summary>
    Private Sub _rootElement_Changing(sender As Object, e As XObjectChangeEventArgs)
        '
        ' Handle a changing event.
        '
        Select Case e.ObjectChange
            Case XObjectChange.Add
                '
                ' An element is about to be added to the root. Not sure we need to track this.
                '
            Case XObjectChange.Remove
                '
                ' An element is about to be removed from the root.
                '
                Dim removedElement As XElement = TryCast(sender, XElement)
                If removedElement IsNot Nothing Then
                    '
                    ' Capture it on the undo stack
                    '
                    _undoStack.Push(New ElementRemoveUndoRedoOperation(removedElement))
                    '
                    ' Any new action clears the redo stack.
                    '
                    _redoStack.Clear()
                End If
            Case XObjectChange.Name
                '
                ' An attribute name was modified.
                '
            Case XObjectChange.Value
                '
                ' Something's value has changed but we don't know the element or the old value.
                '
        End Select
    End Sub

End Class
''' <summary>
''' A stack of UndoRedoOperations.
''' </summary>
Public Class UndoRedoOperationStack
    Inherits Stack(Of UndoRedoOperation)

End Class
''' <summary>
''' Holds changes to an element that must be tracked for undo redo purposes.
''' </summary>
Public Class UndoRedoOperation
    Private _element As XElement
    Friend Sub New(element As XElement)
        _element = element
    End Sub

    Public ReadOnly Property Element As XElement
        Get
            Return _element
        End Get
    End Property

    Public Overridable Sub Undo()
        Trace.TraceInformation(String.Format("UnDoing {0}", Me.GetType.Name), Me.GetType.Name)
    End Sub

    Public Overridable Sub ReDo()
        Trace.TraceInformation(String.Format("ReDoing {0}", Me.GetType.Name), Me.GetType.Name)
    End Sub

End Class
''' <summary>
''' Undo removes the element. Redo puts it back before the next sibling element found when the
''' add was recorded.
''' </summary>
Public Class ElementAddUndoRedoOperation
    Inherits UndoRedoOperation
    Private _previousElement As XElement
    Private _nextElement As XElement
    Private _parentElement As XElement
    ''' <summary>
    ''' Runs from the Changed event, so Parent and siblings describe the position just after the
    ''' add.
    ''' </summary>
    Friend Sub New(element As XElement)
        MyBase.New(element)
        _parentElement = element.Parent
        _previousElement = Nothing
        ' Only element siblings count. Text, comments and other nodes in between are skipped.
        Dim previousNode As XNode = element.PreviousNode
        Do While previousNode IsNot Nothing
            If TypeOf (previousNode) Is XElement Then
                _previousElement = previousNode
                Exit Do
            End If
            previousNode = previousNode.PreviousNode
        Loop
        _nextElement = Nothing
        Dim nextNode As XNode = element.NextNode
        Do While nextNode IsNot Nothing
            If TypeOf (nextNode) Is XElement Then
                _nextElement = nextNode
                Exit Do
            End If
            nextNode = nextNode.NextNode
        Loop
    End Sub

    Public Overrides Sub Undo()
        MyBase.Undo()
        '
        ' Remove the element
        '
        Me.Element.Remove()
    End Sub

    Public Overrides Sub ReDo()
        MyBase.ReDo()
        ' Placement relies on stack order: later operations are undone first, so the captured
        ' parent and next element are back in place. With no following element, the element is
        ' appended to the parent.
        If _nextElement Is Nothing Then
            '
            ' Add at end
            '
            _parentElement.Add(Me.Element)
        Else
            '
            ' Add before next
            '
            _nextElement.AddBeforeSelf(Me.Element)
        End If
    End Sub

End Class
''' <summary>
''' Mirror of ElementAddUndoRedoOperation. Undo reinserts the element and Redo removes it again.
''' </summary>
Public Class ElementRemoveUndoRedoOperation
    Inherits UndoRedoOperation
    Private _previousElement As XElement
    Private _nextElement As XElement
    Private _parentElement As XElement
    ''' <summary>
    ''' Runs from the Changing event, so Parent and siblings still describe the position before
    ''' removal.
    ''' </summary>
    Friend Sub New(element As XElement)
        MyBase.New(element)
        _parentElement = element.Parent
        _previousElement = Nothing
        Dim previousNode As XNode = element.PreviousNode
        Do While previousNode IsNot Nothing
            If TypeOf (previousNode) Is XElement Then
                _previousElement = previousNode
                Exit Do
            End If
            previousNode = previousNode.PreviousNode
        Loop
        _nextElement = Nothing
        Dim nextNode As XNode = element.NextNode
        Do While nextNode IsNot Nothing
            If TypeOf (nextNode) Is XElement Then
                _nextElement = nextNode
                Exit Do
            End If
            nextNode = nextNode.NextNode
        Loop
    End Sub

    Public Overrides Sub Undo()
        MyBase.Undo()
        ' Position is restored relative to the next element only. Example: children A,
        ' comment, B. Removing A records B as next, and undo gives the order comment, A, B.
        If _nextElement Is Nothing Then
            '
            ' Add at end
            '
            _parentElement.Add(Me.Element)
        Else
            '
            ' Add before next
            '
            _nextElement.AddBeforeSelf(Me.Element)
        End If
    End Sub

    Public Overrides Sub ReDo()
        MyBase.ReDo()
        '
        ' Remove the element
        '
        Me.Element.Remove()
    End Sub

End Class
Public Class ElementValueChangeUndoRedoOperation
    Inherits UndoRedoOperation
    Private _originalValue As Object

    Friend Sub New(element As XElement, originalValue As Object)
        MyBase.New(element)
        _originalValue = originalValue
    End Sub

    Public Overrides Sub Undo()
        MyBase.Undo()
    End Sub

    Public Overrides Sub ReDo()
        MyBase.ReDo()
    End Sub
End Class
