''' <summary>
''' A simple observable.
''' </summary>
Public MustInherit Class ObservableBase(Of T)
    Implements IObservable(Of T)
    Implements IDisposable

    ''' <summary>
    ''' Token returned by Subscribe. Disposing it removes its one observer from the observer list of
    ''' the observable that created it.
    ''' </summary>
    Private Class Unsubscriber
        Implements IDisposable

        Private _observable As IObservable(Of T)

        Private _observers As List(Of IObserver(Of T))

        Private _observer As IObserver(Of T)

        Private disposedValue As Boolean

        Public Sub New(observers As List(Of IObserver(Of T)),
                       observable As IObservable(Of T),
                       observer As IObserver(Of T))

            ' This is the observable's own list object, so removing an observer here changes who
            ' the observable notifies.
            Me._observers = observers
            Me._observable = observable
            Me._observer = observer

        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)

            If Not Me.disposedValue Then

                If disposing Then

                    If Me._observer IsNot Nothing Then

                        ' A Nothing observer, or one that is no longer listed, is skipped. An
                        ' observer can drop out when a completion or error clears the list.
                        ' Removal takes the same list lock that the notify methods hold.
                        If Me._observers.Contains(Me._observer) Then

                            SyncLock Me._observers

                                Me._observers.Remove(Me._observer)

                            End SyncLock

                        End If

                    End If

                    ' Dropping the references turns later Dispose calls into no-ops, and the token
                    ' no longer keeps the list or the observable alive.
                    Me._observer = Nothing
                    Me._observers = Nothing
                    Me._observable = Nothing

                End If

            End If

            Me.disposedValue = True

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

            Me.Dispose(True)

            GC.SuppressFinalize(Me)

        End Sub

    End Class

    ' fields
    Private ReadOnly _observers As List(Of IObserver(Of T))

    Private disposedValue As Boolean

    ' constructors and finalizers
    Protected Sub New()

        Me._observers = New List(Of IObserver(Of T))()

    End Sub

    ' properties
    Protected ReadOnly Property Observers As List(Of IObserver(Of T))
        Get
            Return Me._observers
        End Get
    End Property

    'methods

    Public Overridable Function Subscribe(observer As IObserver(Of T)) As IDisposable Implements IObservable(Of T).Subscribe

        ' Duplicates are not added, yet each call returns a new token. Disposing any of the tokens
        ' for the same observer removes it.
        If Not Me._observers.Contains(observer) Then

            SyncLock Me._observers

                Me._observers.Add(observer)

            End SyncLock

        End If

        Return New Unsubscriber(Me._observers,
                                Me,
                                observer)

    End Function

    Protected Overridable Sub NotifyOnNext(value As T)

        SyncLock Me._observers

            ' Observers are called from a snapshot while the lock is held. An observer that
            ' unsubscribes inside its callback takes the same lock again on the same thread, which
            ' SyncLock allows.
            For Each observer As IObserver(Of T) In Me._observers.ToArray()

                observer.OnNext(value)

            Next

        End SyncLock

    End Sub

    Protected Overridable Sub NotifyOnCompleted()

        SyncLock Me._observers

            For Each observer As IObserver(Of T) In Me._observers.ToArray()

                observer.OnCompleted()

            Next

            ' After completion every observer is dropped, so later notifications reach nobody
            ' until new subscriptions arrive.
            Me._observers.Clear()

        End SyncLock

    End Sub

    Protected Overridable Sub NotifyOnError(ex As Exception)

        SyncLock Me._observers

            For Each observer As IObserver(Of T) In Me._observers.ToArray()

                observer.OnError(ex)

            Next

            ' As with completion, an error ends all current subscriptions.
            Me._observers.Clear()

        End SyncLock

    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)

        If Not Me.disposedValue Then

            ' Only the flag is set; the observer list is left as it is.
            disposedValue = True
        End If

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Me.Dispose(True)

        GC.SuppressFinalize(Me)

    End Sub

End Class
