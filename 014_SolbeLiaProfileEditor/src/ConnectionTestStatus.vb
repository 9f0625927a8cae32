''' <summary>
''' Enumeration that enumerates the connection test status.
''' </summary>
Public Enum ConnectionTestStatus
    ''' <summary>
    ''' Connection test not done.
    ''' </summary>
    NotTested

    ''' <summary>
    ''' The connection test is ongoing.
    ''' </summary>
    TestingConnection

    ''' <summary>
    ''' The connection test is completed.
    ''' </summary>
    TestCompleted
End Enum
