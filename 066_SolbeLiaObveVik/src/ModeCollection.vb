' A read-only list of Mode objects that can also be looked up by each mode's Id string.
Imports System.Collections.ObjectModel

Public Class ModeCollection
  Inherits ReadOnlyCollection(Of Mode)

  ''' <summary>
  ''' ReadOnlyCollection wraps the given list without copying it, so later changes to that list show
  ''' through here.
  ''' </summary>
  Public Sub New(ByVal list As IList(Of Mode))
    MyBase.New(list)
  End Sub

  Public ReadOnly Property Keys As String()
    Get
      Return Me.Select(Function(m) m.Id).ToArray
    End Get
  End Property

  Default Public Overloads ReadOnly Property Item(ByVal key As String) As Mode
    Get
      ' This is a linear scan comparing Id with Equals; if several modes share an Id, the first in
      ' list order wins, and an unknown key gives Nothing rather than an exception.
      Dim l_result As IEnumerable(Of Mode) = Me.Where(Function(m) m.Id.Equals(key)).Select(Function(m) m)
      If l_result.Count > 0 Then Return l_result.First Else Return Nothing
    End Get
  End Property

  Public Overloads Function Contains(ByVal key As String) As Boolean
    If Me.Item(key) Is Nothing Then Return False Else Return True
  End Function

End Class
