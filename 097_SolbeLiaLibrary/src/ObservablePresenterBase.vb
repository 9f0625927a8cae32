''' <summary>
''' Lets a presenter act as an observable of feeds by delegating to a private ObservableBase
''' instance, since the class already inherits PresenterBase. The nested class only re-exposes the
''' protected notify methods as Protected Friend so that the outer class can call them. Duplicate
''' handling, unsubscribe tokens and clearing observers on completion or error all come from
''' ObservableBase.
''' </summary>
Public Class ObservablePresenterBase(Of T As Interfaces.Application.IFeed)
    Inherits PresenterBase
    Implements IObservable(Of T)

    Private Class InternalObservable(Of T2)

        Inherits ObservableBase(Of T2)

        Public Sub New()

        End Sub

        Protected Friend Overloads Sub NotifyOnNext(feed As T2)

            MyBase.NotifyOnNext(feed)

        End Sub

        Protected Friend Overloads Sub NotifyOnError(ex As Exception)

            MyBase.NotifyOnError(ex)

        End Sub

        Protected Friend Overloads Sub NotifyOnCompleted()

            MyBase.NotifyOnCompleted()

        End Sub

    End Class

    ' fields
    Private ReadOnly _observable As InternalObservable(Of T)

    ' constructors and finalizers
    Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)

        Me._observable = New InternalObservable(Of T)()

    End Sub

    ' IObservable(Of T) implementation
    Public Function Subscribe(observer As IObserver(Of T)) As IDisposable Implements IObservable(Of T).Subscribe

        Return Me._observable.Subscribe(observer)

    End Function

    ' methods
    Protected Overloads Sub NotifyOnNext(feed As T)

        Me._observable.NotifyOnNext(feed)

    End Sub

    Protected Overloads Sub NotifyOnError(ex As Exception)

        Me._observable.NotifyOnError(ex)

    End Sub

    Protected Overloads Sub NotifyOnCompleted()

        Me._observable.NotifyOnCompleted()

    End Sub

End Class
