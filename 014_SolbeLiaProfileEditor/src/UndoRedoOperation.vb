' Records edits to an XML tree as objects that can be reversed and reapplied. The base class holds
' the affected element, and its Undo and ReDo write a trace line naming the concrete subclass.
' Each override calls the base first and then moves the element. The add and remove operations
' read the element's parent and its nearest element siblings when they are built. An add operation
' must therefore be created after the element is inserted, and a remove operation before it is
' detached.
Option Explicit On
Option Strict On

Public Class UndoRedoOperation

#Region " Fields "
  Private _element As XElement
#End Region ' Fields

#Region " Constructors "

  Friend Sub New(ByVal element As XElement)

    _element = element

  End Sub

#End Region ' Constructors

#Region " Properties "
  Public ReadOnly Property Element As XElement
    Get
      Return _element
    End Get
  End Property
#End Region ' Properties

#Region " Methods "

  Public Overridable Sub Undo()
    ' GetType returns the runtime type, so the trace reads, for example, "UnDoing
    ' ElementAddUndoRedoOperation".
    Trace.WriteLine(String.Format("UnDoing {0}", Me.GetType.Name))
  End Sub

  Public Overridable Sub ReDo()
    Trace.WriteLine(String.Format("ReDoing {0}", Me.GetType.Name))
  End Sub

#End Region ' Methods

End Class


Public Class ElementAddUndoRedoOperation
  Inherits UndoRedoOperation

#Region " Attributes "
  Private _previousElement As XElement
  Private _nextElement As XElement
  Private _parentElement As XElement
#End Region ' Attributes

#Region " Constructors "

  Friend Sub New(ByVal element As XElement)
    MyBase.New(element)

    ' The parent is read now, while the element is attached. ReDo appends to it when there is no
    ' next sibling.
    _parentElement = element.Parent

    _previousElement = Nothing
    ' Steps back over non-element nodes, such as text or comments, to the nearest element sibling.
    ' It stays Nothing when there is none.
    Dim n As XNode = element.PreviousNode
    While n IsNot Nothing
      If (TypeOf n Is XElement) Then
        _previousElement = CType(n, XElement)
        Exit While
      End If
      n = n.PreviousNode
    End While

    _nextElement = Nothing
    ' The same walk going forward. This sibling is the anchor that ReDo inserts before. For
    ' children A, X, B it is B. If X was last, it is Nothing.
    n = element.NextNode
    While n IsNot Nothing
      If (TypeOf n Is XElement) Then
        _nextElement = CType(n, XElement)
        Exit While
      End If
      n = n.NextNode
    End While
  End Sub

#End Region ' constructors

#Region " methods "

  Public Overrides Sub Undo()
    MyBase.Undo()
    ' Element added so remove on UnDo
    Me.Element.Remove()
  End Sub

  Public Overrides Sub ReDo()
    MyBase.ReDo()
    ' Reinserting before the recorded sibling puts the element back in its original slot.
    ' Appending to the parent covers the case where it was the last element.
    If _nextElement Is Nothing Then
      _parentElement.Add(Me.Element)
    Else
      _nextElement.AddBeforeSelf(Me.Element)
    End If
  End Sub
#End Region ' methods
End Class

Public Class ElementRemoveUndoRedoOperation
  Inherits UndoRedoOperation

#Region " Attributes "
  Private _previousElement As XElement
  Private _nextElement As XElement
  Private _parentElement As XElement
#End Region ' Attributes

#Region " Constructors "

  Friend Sub New(ByVal element As XElement)
    MyBase.New(element)

    ' Captured before removal, because once the element is detached it has no parent or siblings.
    _parentElement = element.Parent

    _previousElement = Nothing
    Dim n As XNode = element.PreviousNode
    While n IsNot Nothing
      If (TypeOf n Is XElement) Then
        _previousElement = CType(n, XElement)
        Exit While
      End If
      n = n.PreviousNode
    End While

    _nextElement = Nothing
    n = element.NextNode
    While n IsNot Nothing
      If (TypeOf n Is XElement) Then
        _nextElement = CType(n, XElement)
        Exit While
      End If
      n = n.NextNode
    End While
  End Sub

#End Region ' constructors

#Region " methods "

  Public Overrides Sub Undo()
    MyBase.Undo()
    ' Element removed so add back on UnDo
    If _nextElement Is Nothing Then
      _parentElement.Add(Me.Element)
    Else
      _nextElement.AddBeforeSelf(Me.Element)
    End If
  End Sub

  Public Overrides Sub ReDo()
    MyBase.ReDo()
    Me.Element.Remove()
  End Sub
#End Region ' methods
End Class

Public Class ElementValueChangeUndoRedoOperation
  Inherits UndoRedoOperation

#Region " Attributes "
  Private _originalValue As Object
#End Region ' Attributes

#Region " Constructors "

  Friend Sub New(ByVal element As XElement, ByVal originalValue As Object)
    MyBase.New(element)

    _originalValue = originalValue

  End Sub

#End Region ' constructors

#Region " methods "

  Public Overrides Sub Undo()
    MyBase.Undo()
  End Sub

  Public Overrides Sub ReDo()
    MyBase.ReDo()
  End Sub
#End Region ' methods
End Class
