' The enumerator walks a VirtualizingList by index through the list's own indexer. It reads Count
' once, on the first MoveNext, so items added later are not visited. A small state value tracks
' progress: -1 before the start, 0 while on an item and 1 when finished. Once finished, MoveNext
' keeps returning False. Reset is not supported, so enumerating again needs a new enumerator.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.Specialized

''' <summary>
''' Represents a list that supports INotifyCollectionChanged events.
''' </summary>
''' <typeparam name="T">Type of object in list</typeparam>
Partial Public Class VirtualizingList(Of T)
    Implements IList, Generic.IList(Of T), INotifyCollectionChanged
#Region "Enumerators"

    Private NotInheritable Class VirtualEnumerator
        Implements IDisposable, IEnumerator, Generic.IEnumerator(Of T)
        Private mlst As VirtualizingList(Of T)
        Private index As Integer
        ''' <summary>
        ''' This is set to Count - 1 on the first MoveNext; a list of 3 gives 2, so indexes 0 to 2
        ''' are visited, and an empty list gives -1, which ends at once.
        ''' </summary>
        Private upperbound As Integer
        Private Current_Item As T
        Private disposed As Boolean
        Private state As Integer

        <DebuggerNonUserCode>
        Sub New(ByVal l As VirtualizingList(Of T))
            MyBase.New()
            mlst = l
            state = -1
        End Sub

        Friend Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Try
                ' State 0 advances to the next index, state 1 means finished, and any other value
                ' (the initial -1) starts from index 0.
                Select Case state
                    Case 0
                        If disposed Then Return False
                        state = -1
                        index = index + 1
                    Case 1
                        Return False
                    Case Else
                        If disposed Then Return False
                        upperbound = mlst.Count - 1
                        index = 0
                End Select

                ' If the index has run past the upper bound, control falls through and the state
                ' becomes finished.
                If index <= upperbound Then
                    Current_Item = mlst(index)
                    state = 0
                    Return True
                End If

            Catch ex As Exception
                ' If the indexer throws, the enumerator is marked finished before the exception is
                ' rethrown, so later calls return False.
                state = 1
                Throw
            End Try
            state = 1
            Return False
        End Function

        <DebuggerNonUserCode>
        Private Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Resetting always throws NotSupportedException.
            Throw New NotSupportedException
        End Sub

        <DebuggerNonUserCode>
        Private Sub Dispose() Implements IDisposable.Dispose
            disposed = True
            ' With disposed already set, this call returns False without changing anything; it is
            ' the next step that marks the enumeration as finished.
            MoveNext()
            state = 1
        End Sub

        Private ReadOnly Property Current() As T Implements Generic.IEnumerator(Of T).Current
            <DebuggerNonUserCode>
            Get
                ' This holds Nothing (the default of T) before the first MoveNext, and after the
                ' end it keeps returning the last item read.
                Return Current_Item
            End Get
        End Property

        Private ReadOnly Property ObjectsCurrent() As Object Implements IEnumerator.Current
            <DebuggerNonUserCode>
            Get
                Return Current_Item
            End Get
        End Property

    End Class

#End Region

End Class
