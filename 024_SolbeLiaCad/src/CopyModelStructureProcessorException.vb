''' <summary>
''' Baseclass for exceptions in copymodelprocessor
''' </summary>
<Serializable()> _
Public Class CopyModelStructureProcessorException
	Inherits Exception

	''' <summary>
	''' Starts as an empty list, so RelatedExceptions is non-null unless the setter is given
	''' Nothing.
	''' </summary>
	Private _relatedExceptions As New List(Of Exception)

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()

		MyBase.New()

	End Sub

	''' <summary>
	''' Constructor with message
	''' </summary>
	''' <param name="message"></param>
	Public Sub New(message As String)

		MyBase.New(message)

	End Sub

	''' <summary>
	''' Constructor with inner exception
	''' </summary>
	''' <param name="message"></param>
	''' <param name="innerException"></param>
	Public Sub New(message As String, innerException As Exception)

		MyBase.New(message, innerException)

	End Sub

	''' <summary>
	''' Constructor with Serizliable
	''' </summary>
	''' <param name="info"></param>
	''' <param name="context"></param>
	Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

		' Only base-class data is restored from info. The field initializer runs again, so a
		' deserialized instance has an empty RelatedExceptions list.
		MyBase.New(info, context)

	End Sub

	''' <summary>
	''' Get/Set related exceptions
	''' </summary>
	Public Property RelatedExceptions As List(Of Exception)
		Get
			Return _relatedExceptions
		End Get
		Set(value As List(Of Exception))
			' Replaces the list outright; Nothing is accepted, and later reads then return
			' Nothing.
			_relatedExceptions = value
		End Set
	End Property

End Class

   ' component related
   <Serializable()> _
Public Class ComponentRelatedException
	Inherits CopyModelStructureProcessorException

       ' local private fields
       Private _component As Component

       ''' <summary>
       ''' The parameterless and message constructors leave Component as Nothing; the subclasses
       ''' below assign it after the base constructor returns.
       ''' </summary>
       Public Sub New()

		MyBase.New()

	End Sub

	Public Sub New(message As String)

		MyBase.New(message)

	End Sub

	Public Sub New(message As String, innerException As Exception)

		MyBase.New(message, innerException)

	End Sub

	''' <summary>
	''' Component is not read from info, so after deserialization it is Nothing.
	''' </summary>
	Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

		MyBase.New(info, context)

	End Sub

       ''' <summary>
       ''' Get/set component
       ''' </summary>
       Public Property Component As Component
           Get
               Return _component
           End Get
           Set(value As Component)
               _component = value
           End Set
       End Property

   End Class

   ''' <summary>
   ''' ValidateFilePathsProcessor adds one of these for each checked component whose proposed
   ''' directory and file name, joined with the directory separator and compared without regard to
   ''' case, equal those of a component that refers to a different document.
   ''' </summary>
   <Serializable()> _
   Public Class FileNameNotUniqueException
       Inherits ComponentRelatedException

       Public Sub New(c As Component)
           MyBase.New()
           Me.Component = c
       End Sub

       Public Sub New(message As String, c As Component)
           MyBase.New(message)
           Me.Component = c
       End Sub

       Public Sub New(message As String, innerException As Exception, c As Component)
           MyBase.New(message, innerException)
           Me.Component = c
       End Sub

       Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

           MyBase.New(info, context)

       End Sub

   End Class

   ''' <summary>
   ''' ValidateFilePathsProcessor adds one of these when a checked component's proposed file name is
   ''' empty or contains a character from Path.GetInvalidFileNameChars.
   ''' </summary>
   <Serializable()> _
   Public Class NewFileNameNotValidException
       Inherits ComponentRelatedException

       Public Sub New(c As Component)
           MyBase.New()
           Me.Component = c
       End Sub

       Public Sub New(message As String, c As Component)
           MyBase.New(message)
           Me.Component = c
       End Sub

       Public Sub New(message As String, innerException As Exception, c As Component)
           MyBase.New(message, innerException)
           Me.Component = c
       End Sub

       Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

           MyBase.New(info, context)

       End Sub

   End Class
