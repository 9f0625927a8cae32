''' <summary>
''' Represents an error caused by interaction with a command source.
''' </summary>
<Serializable>
Public Class CommandSourceException
    Inherits Exception

    ''' <summary>
    ''' Derives directly from Exception, so a handler for this type does not catch
    ''' InvalidCommandSourceException.
    ''' </summary>
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Needed so that the Serializable exception can be rebuilt when it is deserialized.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                      context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' Represents an error caused by parsing invalid commands from a command source.
''' </summary>
<Serializable>
Public Class InvalidCommandSourceException
    Inherits Exception

    ''' <summary>
    ''' Not a subclass of CommandSourceException. Where either can occur, catch both types
    ''' separately.
    ''' </summary>
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                      context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
