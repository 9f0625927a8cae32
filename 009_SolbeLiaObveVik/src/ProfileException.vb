Namespace SolbeLia.ObveVik
''' <summary>
''' <see cref="Exception"/> object for the <see cref="Profile"/> namespace.
''' </summary>
<Serializable()> _
Public Class ProfileException
  Inherits System.Exception

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileException"/> class.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileException"/> class.
  ''' </summary>
  ''' <param name="Message"> The message.</param>
  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileException"/> class.
  ''' </summary>
  ''' <param name="Message"> The message.</param>
  ''' <param name="InnerException">The inner exception.</param>
  Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
    MyBase.New(Message, InnerException)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileException"/> class.
  ''' </summary>
  ''' <param name="Info"> The Info.</param>
  ''' <param name="Context">The Context.</param>
  Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
    ' A Serializable exception needs this constructor to be rebuilt after crossing a serialization
    ' boundary. Without it, deserialising this type fails.
    MyBase.New(Info, Context)
  End Sub
End Class

''' <summary>
''' <see cref="ProfileException"/> that is thrown when a profile load operation fails.
''' </summary>
<Serializable()> _
Public Class ProfileLoadFailedException
  Inherits ProfileException

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileLoadFailedException"/> class.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileLoadFailedException"/> class.
  ''' </summary>
  ''' <param name="Message"> The message.</param>
  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileLoadFailedException"/> class.
  ''' </summary>
  ''' <param name="Message"> The message.</param>
  ''' <param name="InnerException">The inner exception.</param>
  Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
    MyBase.New(Message, InnerException)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileLoadFailedException"/> class.
  ''' </summary>
  ''' <param name="Info"> The Info.</param>
  ''' <param name="Context">The Context.</param>
  Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
    ' Adds no fields, so the base constructor restores all state.
    MyBase.New(Info, Context)
  End Sub
End Class

''' <summary>
''' <see cref="ProfileException"/> thrown when a profile save operation fails.
''' </summary>
<Serializable()> _
Public Class ProfileSaveFailedException
  Inherits ProfileException

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileSaveFailedException"/> class.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileSaveFailedException"/> class.
  ''' </summary>
  ''' <param name="Message"> The message.</param>
  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileSaveFailedException"/> class.
  ''' </summary>
  ''' <param name="Message"> The message.</param>
  ''' <param name="InnerException">The inner exception.</param>
  Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
    MyBase.New(Message, InnerException)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="ProfileSaveFailedException"/> class.
  ''' </summary>
  ''' <param name="Info"> The Info.</param>
  ''' <param name="Context">The Context.</param>
  Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
    ' Like the load variant, this type holds no extra state, so the base constructor restores
    ' everything.
    MyBase.New(Info, Context)
  End Sub
End Class

''' <summary>
''' Thrown when a feature rebuild operation fails.
''' </summary>
Public Class FeatureRebuildErrorException
  Inherits Exception

  ''' <summary>
  ''' Derives from Exception, not ProfileException, and is not marked Serializable. Handlers that
  ''' catch ProfileException therefore miss rebuild failures.
  ''' </summary>
  Private ReadOnly _feature As FeatureSection

  ''' <summary>
  ''' Gets the feature that could not be rebuilt.
  ''' </summary>
  Public ReadOnly Property Feature() As FeatureSection
    Get
      Return _feature
    End Get
  End Property

  Public Sub New(ByVal feature As FeatureSection, ByVal inner As Exception)
    ' Reads feature.Id and inner.Message first, so passing Nothing for either throws
    ' NullReferenceException. For Id 7 and inner message "timeout" the text is "Failed to rebuild
    ' feature 7: timeout". inner is kept only as text, not as InnerException, so its type and
    ' stack trace are not carried along.
    MyBase.New($"Failed to rebuild feature {feature.Id}: {inner.Message}")

    _feature = feature
  End Sub

End Class
End Namespace
