''' <summary>
''' Marked serializable so the exception can be passed across AppDomain or remoting boundaries.
''' </summary>
<Serializable()>
Public Class OfflineDocumentNotFoundException
    Inherits Exception
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="message">The CAD Path</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="message">The CAD Path</param>
    ''' <param name="inner">The Exception</param>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="info">The Serialization Info</param>
    ''' <param name="context">The Streaming Context</param>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        ' The runtime calls this when deserializing; without it, rebuilding the exception after it
        ' crosses a boundary fails.
        MyBase.New(info, context)
    End Sub
End Class
