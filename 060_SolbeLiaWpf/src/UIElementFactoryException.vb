''' <summary>
''' Represents errors that occur during user interface creation.
''' </summary>
<Serializable()> _
Public Class UIElementFactoryException

    Inherits Exception


#Region " Construction "

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' UIElementFactory uses this to wrap the failure that stopped user interface creation as the
    ''' inner exception.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Restores the exception's state when it is deserialized.
    ''' </summary>
    Public Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region ' Construction

End Class
