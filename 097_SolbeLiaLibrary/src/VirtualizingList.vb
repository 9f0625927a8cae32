' A list that implements IList, IList(Of T) and change notification, with a private enumerator
' over a List(Of T) held in _VirtualList. The enumerator is a small state machine: -1 before it
' starts, 0 after it yields an item, 1 when finished. The first MoveNext fixes the last index, so
' items added during enumeration are not visited. Dispose stops the enumerator, and Reset is not
' supported.
Imports System.Collections.Specialized

''' <typeparam name="T">The type of data to be contained in the collection.</typeparam>
Partial Public Class VirtualizingList(Of T)
    Implements IList, IList(Of T), INotifyCollectionChanged

#Region " Sub-Classes "
    ''' <summary>
    ''' Implements IEnumerator for VirtualizingList.
    ''' </summary>
    ''' <remarks></remarks>
    Private NotInheritable Class Enumerator
        Implements IDisposable
        Implements IEnumerator
        Implements IEnumerator(Of T)

        ''' <summary>
        ''' Must be assigned before the first MoveNext, because the start branch reads its Count.
        ''' </summary>
        Friend _VirtualList As List(Of T)
        Private _CurrentItem As T
        Private _Stop As Boolean
        Private _State As Integer
        Private CurrentItemIndex As Integer
        ''' <summary>
        ''' Captured once when enumeration starts. For example, a Count of 3 gives 2, so indices 0
        ''' to 2 are yielded and the fourth call returns False.
        ''' </summary>
        Private _LastIndex As Integer

        Public Sub New()
            Me._State = -1
        End Sub

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Try
                Select Case Me._State
                    Case 0
                        ' A stopped, disposed enumerator yields nothing more, even when positioned
                        ' on an item.
                        If Me._Stop Then Return False
                        Me._State = -1
                        '           Increment the index
                        Me.CurrentItemIndex += 1
                    Case 1
                        Return False
                    Case Else
                        If Me._Stop Then Return False
                        ' An empty list gives -1, so the index check fails at once and the
                        ' enumerator finishes.
                        Me._LastIndex = Me._VirtualList.Count - 1
                        '           Start at the first child
                        Me.CurrentItemIndex = 0
                End Select

                '           Is it past the loaded children
                If Me.CurrentItemIndex <= Me._LastIndex Then
                    '           Get the current child,
                    Me._CurrentItem = Me._VirtualList.Item(Me.CurrentItemIndex)
                    Me._State = 0
                    '           and then return true
                    Return True
                End If
            Catch ex As Exception
                ' Marks the enumerator finished before rethrowing, so later calls return False.
                Me._State = 1
                Throw
            End Try
            Me._State = 1
            Return False
        End Function

        Private Sub Reset() Implements IEnumerator.Reset
            ' To enumerate again, obtain a new enumerator.
            Throw New NotSupportedException
        End Sub

#Region " IDispoable "
        ''' <summary>
        ''' Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        ''' </summary>
        Private Sub Dispose() Implements IDisposable.Dispose
            Me._Stop = True
            ' With _Stop set, this returns False without reading the list. State 1 then makes
            ' every later call return False.
            Me.MoveNext()
            Me._State = 1
        End Sub
#End Region

        Private ReadOnly Property Current() As T Implements IEnumerator(Of T).Current
            Get
                ' Default(T) before the first MoveNext. After the end, it still holds the last
                ' yielded item.
                Return Me._CurrentItem
            End Get
        End Property

        Private ReadOnly Property CurrentObject() As Object Implements IEnumerator.Current
            Get
                Return Me._CurrentItem
            End Get
        End Property
    End Class
#End Region

End Class
