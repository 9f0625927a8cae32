''' <summary>
''' Declares a prioritised task contract with a completion event, plus enums for operation results,
''' data freshness and idle or working state, and a TaskScheduler class with integer Add and Remove
''' properties.
''' </summary>
Public Interface ITask
    Event Complete As EventHandler
    Property ID() As Integer
    Property Priority() As Integer
    Sub Run()
End Interface

Public Enum OperationResult
    WaitingForAnotherProxy
    Success
    [Exception]
End Enum

Public Enum DataState
    Uninitialized
    UpToDateWithSource
    ChangedByUser
    [Error]
End Enum

Public Enum ObjectState
    Idle
    Working
End Enum

Public Class TaskScheduler

    Property [Add]() As Integer
        Get
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Property [Remove]() As Integer
        Get
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
End Class
