Namespace Global.SolbeLia.Interfaces.Application

    ''' <summary>
    ''' A worker whose progress is observed as a sequence of T.
    ''' </summary>
    Public Interface IWorker(Of T)
        Inherits IWorker, IObservable(Of T)
    End Interface

End Namespace
