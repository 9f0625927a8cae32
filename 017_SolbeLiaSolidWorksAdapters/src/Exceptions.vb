''' <summary>
''' Raised when the adapter holds no document for a file it is asked about.
''' </summary>
<Serializable()>
Public Class DocumentMissingException
  Inherits Exception

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub
End Class

''' <summary>
''' Raised when a document holds no feature for the feature it is asked about.
''' </summary>
<Serializable()>
Public Class FeatureMissingException
  Inherits Exception

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub
End Class
