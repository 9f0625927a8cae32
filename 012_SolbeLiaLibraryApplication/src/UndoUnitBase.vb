Namespace SolbeLia.Library.Application
''' <summary>
''' A reversible action that can hold child units. The base Do only runs the children in list order,
''' and the base Undo only runs them in reverse list order.
''' </summary>
Public MustInherit Class UndoUnitBase
	Implements IDisposable

  Private ReadOnly _targetObject As Object
  Private ReadOnly _name As String

  Private _isUndone As Boolean
  Public Event IsUndoneChanged As EventHandler

  ''' <summary>
  ''' UndoManager.Add fills this with units added while this unit's Do() runs. They are replayed by
  ''' Do and Undo.
  ''' </summary>
  Private ReadOnly _children As New List(Of UndoUnitBase)

  Protected Sub New(targetObject As Object, name As String)
    _targetObject = targetObject
    _name = name
  End Sub

  Public ReadOnly Property TargetObject() As Object
    Get
      Return _targetObject
    End Get
  End Property

  Public ReadOnly Property Name() As String
    Get
      Return _name
    End Get
  End Property

  Public Property IsUndone() As Boolean
    Get
      Return _isUndone
    End Get
    Set(ByVal value As Boolean)
      ' IsUndoneChanged is raised only on an actual change.
      If _isUndone = value Then
        Return
      End If

      _isUndone = value
      RaiseEvent IsUndoneChanged(Me, EventArgs.Empty)
    End Set
  End Property

  Friend ReadOnly Property Children() As List(Of UndoUnitBase)
    Get
      Return _children
    End Get
  End Property

  Public Overridable Sub [Do]()
    For Each unit As UndoUnitBase In _children
      unit.Do()
    Next
  End Sub

  Public Overridable Sub Undo()
    ' Children are undone in the reverse of the order they were done.
    For i As Integer = _children.Count - 1 To 0 Step -1
      _children(i).Undo()
    Next
  End Sub

  Protected Overridable Sub Dispose(disposing As Boolean)

    If Not _disposedValue Then
      _disposedValue = True
    End If

    ' Dispose all child undo units.
    For Each unit As UndoUnitBase In _children
      ' Children are always disposed and the list cleared, so a second Dispose finds nothing left
      ' to dispose.
      unit.Dispose()
    Next

    _children.Clear()
    
  End Sub

  Private _disposedValue As Boolean

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code. Put cleanup code in 'Dispose(disposing As Boolean)' method
    Dispose(disposing:=True)
    GC.SuppressFinalize(Me)
  End Sub
End Class

End Namespace
