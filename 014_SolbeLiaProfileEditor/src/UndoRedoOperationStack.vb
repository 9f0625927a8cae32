''' <summary>
''' A last-in-first-out store of UndoRedoOperation objects, with no added behaviour.
''' </summary>
Public Class UndoRedoOperationStack
  Inherits System.Collections.Generic.Stack(Of UndoRedoOperation)
End Class
