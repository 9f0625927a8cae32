' Walks a BOM row tree depth first, producing one event per MoveNext call and reading each
' configuration and its components only when the walk reaches it. The outer class reports
' StartMainAssembly and EndMainAssembly around the root. Between those, a chain of
' DocumentEnumeratorState objects, each holding its parent's state, reports Start and End for
' every row it enters plus a Component event for each included child. All states share one set of
' finished configuration keys, which lets the walk skip configurations already done, and the
' caller can pass skipChildren on any call to cut the current row short.
Imports System.Collections.Generic
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
Public Class DocumentEnumerator
    ''' <summary>
    ''' Only its CancellationToken is used, handed to every state.
    ''' </summary>
    Private ReadOnly _cw As ObveVikImplementation
    Private ReadOnly _root As BomRow
    Private ReadOnly _topLevelOnly As Boolean
    Private ReadOnly _includeSuppressedComponents As Boolean
    Private ReadOnly _skipVisited As Boolean
    Private ReadOnly _cutListMode As CutListReadMode = CutListReadMode.Document
    Private ReadOnly _skipExcludeFromBom As Boolean = False


    Public Sub New(cw As ObveVikImplementation, root As BomRow, topLevelOnly As Boolean, includeSuppressedComponents As Boolean, skipVisitedSubAssemblies As Boolean, cutlistMode As CutListReadMode, skipExcludeFromBom As Boolean)
        _cw = cw
        _topLevelOnly = topLevelOnly
        _root = root
        _includeSuppressedComponents = includeSuppressedComponents
        _skipVisited = skipVisitedSubAssemblies
        _cutListMode = cutlistMode
        _skipExcludeFromBom = skipExcludeFromBom
    End Sub

    ''' <summary>
    ''' Keys of configurations whose rows have ended, shared by every state and never cleared, so
    ''' they carry over into a new walk started after MoveNext returned False.
    ''' </summary>
    Private _visitedRowKeys As New HashSet(Of String)

    Public ReadOnly Property Root As BomRow
        Get
            Return _root
        End Get
    End Property

    Private _current As DocumentEnumeratorResult
    Private _currentState As DocumentEnumeratorState

    Public ReadOnly Property Current As DocumentEnumeratorResult
        Get
            Return _current
        End Get
    End Property

    Public Enum DocumentEnumeratorResultType
        StartMainAssembly
        StartSubAssembly
        Component
        EndSubAssembly
        EndMainAssembly
        Cancelled
    End Enum

    Public Class DocumentEnumeratorResult
        Public Property Type() As DocumentEnumeratorResultType
        Public Property ParentRow() As BomRow
        Public Property ChildRow() As BomRow

        Public Overrides Function ToString() As String
            Select Case Type
                Case DocumentEnumeratorResultType.Component
                    Return Type.ToString() & " " & ParentRow.ReferencedConfiguration.FileName
                Case Else
                    Return Type.ToString() & " " & ParentRow.ReferencedConfiguration.FileName
            End Select
        End Function
    End Class

    ''' <summary>
    ''' One frame of the walk for a single row; holding the parent's frame lets a finished row
    ''' resume its parent, so the chain of states acts as the recursion stack.
    ''' </summary>
    Private Class DocumentEnumeratorState
        Private ReadOnly _cancellationToken As CancellationToken
        Private ReadOnly _visitedRowKeys As HashSet(Of String)
        Private _includeSuppressedComponents As Boolean

        Friend Sub New(cancellationToken As CancellationToken, visitedRowKeys As HashSet(Of String), previousState As DocumentEnumeratorState, bomRow As BomRow, cutListMode As CutListReadMode, skipExcludeFromBom As Boolean, includeSuppressedComponents As Boolean)
            _visitedRowKeys = visitedRowKeys
            _bomRow = bomRow
            _previousState = previousState
            _cancellationToken = cancellationToken
            _cutListMode = cutListMode
            _skipExcludeFromBom = skipExcludeFromBom
            _includeSuppressedComponents = includeSuppressedComponents
        End Sub

        Public Overrides Function ToString() As String
            Return _bomRow.ToString
        End Function

        Private ReadOnly _bomRow As BomRow
        Private ReadOnly _cutListMode As CutListReadMode = CutListReadMode.Document
        Private ReadOnly _skipExcludeFromBom As Boolean = False
        Private ReadOnly _previousState As DocumentEnumeratorState
        Private _components As IEnumerable(Of Component)
        ''' <summary>
        ''' Two cursors over the same Children list: the first drives the descent into each child,
        ''' the second the later Component events.
        ''' </summary>
        Private _subAssemblyIndex As Integer = 0
        Private _childRowIndex As Integer = 0

        Private _value As DocumentEnumeratorResult

        Public ReadOnly Property Value As DocumentEnumeratorResult
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' For one row, events come in this order: StartSubAssembly, the full walk of each included
        ''' child in turn, a Component event per included child, then EndSubAssembly. For root R
        ''' with leaf children X and Y, successive calls give Start R, Start X, End X, Start Y, End
        ''' Y, Component X, Component Y, End R, and then Nothing.
        ''' </summary>
        Public Function MoveNext(skipChildren As Boolean, skipVisited As Boolean) As DocumentEnumeratorState
            If _value Is Nothing Then
                _bomRow.ReferencedConfiguration.Read(Nothing, False)
                _value = New DocumentEnumeratorResult With {.Type = DocumentEnumeratorResultType.StartSubAssembly, .ParentRow = _bomRow}
                Return Me
            End If

            ' An ended state advances its parent within the same call and passes skipChildren
            ' along, so True on this call also ends the parent; the root returns Nothing, which
            ' the outer MoveNext turns into EndMainAssembly.
            If _value.Type = DocumentEnumeratorResultType.EndSubAssembly Then 'Finished Enumerating Components
                If _previousState IsNot Nothing Then Return _previousState.MoveNext(skipChildren, skipVisited)
                Return _previousState
            End If

            ' Components are read the first time the row moves past Start; if cancellation has
            ' been requested, a Cancelled event is reported instead of going on.
            If _components Is Nothing Then
                _bomRow.ReferencedConfiguration.ReadComponents(_cutListMode, _skipExcludeFromBom, _cancellationToken)
                If _cancellationToken.IsCancellationRequested Then
                    _value = New DocumentEnumeratorResult With {.Type = DocumentEnumeratorResultType.Cancelled}
                    Return Me
                End If
                _components = _bomRow.ReferencedConfiguration.ReferencedComponents
            End If

            ' When skipChildren is set, or when skipVisited is set and this configuration's key
            ' has already ended, the row goes straight to EndSubAssembly without listing its
            ' children.
            If Not skipChildren And (Not skipVisited Or Not _visitedRowKeys.Contains(_bomRow.ReferencedConfiguration.Key)) Then
                If _components IsNot Nothing Then
                    'List Components
                    If Not _bomRow.HasBeenRead Then
                        ' i counts every component, skipped ones included, so a child keeps its
                        ' position in the full list: with components A (suppressed, not included)
                        ' and B, only B is added, with index 1 and key suffix -1.
                        Dim i As Integer = 0
                        For Each c As Component In _components
                            ' AndAlso keeps Read from running for a suppressed component that is
                            ' not included; a component whose document fails to Read gets no row.
                            If (_includeSuppressedComponents Or Not c.IsSuppressed) AndAlso c.ReferencedDocument.Read(Nothing, False) Then
                                Dim childRow As BomRow = New BomRow(_bomRow, c.ReferencedDocument, i, c.IsSuppressed, c.IsEnvelope, c.IsVirtual, c.ExcludeFromBom, c.ComponentReference)
                                _bomRow.AddChild(childRow, childRow.Key & "-" & i.ToString)
                            End If
                            i += 1
                        Next
                        ' The flag is kept on the row itself, so a row that was already read keeps
                        ' its existing children and is not filled a second time.
                        _bomRow.HasBeenRead = True
                    End If

                    If _subAssemblyIndex < _bomRow.Children.Count Then
                        Dim child As BomRow = _bomRow.GetChildByIndex(_subAssemblyIndex)
                        _subAssemblyIndex += 1
                        ' A child that is not included gets no descent, and the same call goes on
                        ' to the Component step below.
                        If (_includeSuppressedComponents Or Not child.IsSuppressed) Then
                            Dim state As New DocumentEnumeratorState(_cancellationToken, _visitedRowKeys, Me, child, _cutListMode, _skipExcludeFromBom, _includeSuppressedComponents)
                            ' The new state is advanced once, so it reads its configuration and
                            ' reports StartSubAssembly as the current event.
                            state.MoveNext(skipChildren, skipVisited)
                            Return state
                        End If
                    End If

                    If _childRowIndex < _bomRow.Children.Count Then
                        Dim childRow As BomRow = _bomRow.GetChildByIndex(_childRowIndex)
                        _childRowIndex += 1
                        If (_includeSuppressedComponents Or Not childRow.IsSuppressed) Then
                            _value = New DocumentEnumeratorResult With {.Type = DocumentEnumeratorResultType.Component, .ParentRow = _bomRow, .ChildRow = childRow}
                            Return Me
                        End If
                    End If
                End If
            End If

            ' A key is added only when its row ends, so another occurrence of the same
            ' configuration inside that row's own subtree is not skipped.
            _visitedRowKeys.Add(_bomRow.ReferencedConfiguration.Key)

            _value = New DocumentEnumeratorResult With {.Type = DocumentEnumeratorResultType.EndSubAssembly, .ParentRow = _bomRow}
            Return Me
        End Function
    End Class

    ''' <summary>
    ''' Returns True while Current holds an event. After EndMainAssembly, the next call clears
    ''' Current and returns False, and a call after that starts a new walk from the root.
    ''' </summary>
    Public Function MoveNext(skipChildren As Boolean) As Boolean
        If _currentState Is Nothing Then
            If _current IsNot Nothing Then
                _current = Nothing
                Return False
            Else
                _current = New DocumentEnumeratorResult() With {
                                                .Type = DocumentEnumeratorResultType.StartMainAssembly,
                                                .ParentRow = _root
                                            }
                ' The root state is created but not yet advanced, so the second call yields its
                ' StartSubAssembly.
                _currentState = New DocumentEnumeratorState(_cw.CancellationToken, _visitedRowKeys, Nothing, _root, _cutListMode, _skipExcludeFromBom, _includeSuppressedComponents)
                Return True
            End If
        Else
            _currentState = _currentState.MoveNext(skipChildren, _skipVisited)

            If _currentState Is Nothing Then
                _current = New DocumentEnumeratorResult() With {
                                                .Type = DocumentEnumeratorResultType.EndMainAssembly,
                                                .ParentRow = _root
                                            }
            Else
                _current = _currentState.Value
            End If

            Return True
        End If
    End Function
End Class
End Namespace
