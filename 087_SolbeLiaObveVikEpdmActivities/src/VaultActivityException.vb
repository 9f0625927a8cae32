''' <summary>
''' Exception raised during work flow activity execution.
''' </summary><remarks>
''' This is to be used for checked exceptions to communicate failure to the initiating host. Use <see cref="System.InvalidOperationException">InvalidOperationException</see> or other
''' exceptions to trap code related exceptions (null reference, out of memory, etc.) which are not normal.
''' </remarks>
Public Class VaultActivityException
    Inherits Exception
    ''' <summary>
    ''' The three standard exception constructors let callers wrap an inner exception when reporting
    ''' a checked failure to the host.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
