''' <summary>
''' Outcome of a ValueProxy fetch, built only through the three shared factories because the
''' constructor is private. Success carries a value. WaitingFor names another proxy whose data must
''' be ready first and leaves Value at the type's default. Exception carries the thrown exception.
''' ValueProxy.CompleteFetchOperation switches on Result and reads only the property that matches;
''' the fields a case doesn't use stay Nothing.
''' </summary>
Public Class FetchOperationResult(Of T)
    Private _result As OperationResult
    Private _value As T
    Private _proxyToWait As ValueProxy
    Private _exception As Exception

    Private Sub New(result As OperationResult, value As T, ByVal waitingFor As ValueProxy, ByVal ex As Exception)
        _result = result
        _value = value
        _proxyToWait = waitingFor
        _exception = ex
    End Sub

    Public Shared Function Success(ByVal value As T) As FetchOperationResult(Of T)
        Return New FetchOperationResult(Of T)(OperationResult.Success, value, Nothing, Nothing)
    End Function
    Public Shared Function WaitingFor(proxy As ValueProxy) As FetchOperationResult(Of T)
        Return New FetchOperationResult(Of T)(OperationResult.WaitingForAnotherProxy, Nothing, proxy, Nothing)
    End Function

    Public Shared Function Exception(ByVal ex As Exception) As FetchOperationResult(Of T)
        Return New FetchOperationResult(Of T)(OperationResult.Exception, Nothing, Nothing, ex)
    End Function


    Public ReadOnly Property Result() As OperationResult
        Get
            Return _result
        End Get
    End Property
    Public ReadOnly Property Value() As T
        Get
            Return _value
        End Get
    End Property
    Public ReadOnly Property ProxyToWait() As ValueProxy
        Get
            Return _proxyToWait
        End Get
    End Property

    Public ReadOnly Property ThrownException() As Exception
        Get
            Return _exception
        End Get
    End Property
End Class
