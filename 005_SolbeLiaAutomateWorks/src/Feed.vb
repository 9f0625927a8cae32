' Defines feed records for a job's lifecycle events, each pairing the job with a fixed title and a
' trace level. The abstract base keeps the job and hands message, source and level to FeedBase,
' while each subclass chooses its own message and level. Constructors are Friend, so only code in
' this assembly creates these feeds.
Imports SolbeLia.Library

Public MustInherit Class JobFeed
	Inherits FeedBase

	Private _job As Job
	Public MustOverride ReadOnly Property Title As String

	Public ReadOnly Property Job As Job
		Get
			Return _job
		End Get
	End Property

	Protected Sub New(job As Job, message As String, source As Object, level As TraceLevel)
		MyBase.New(message, source, level)
		_job = job
	End Sub

End Class

Public Class JobStartedFeed
	Inherits JobFeed

	Friend Sub New(job As Job, source As Object)
		' The message is the configurator's name, so the job must be non-null and have a
		' Configurator.
		MyBase.New(job, job.Configurator.Name, source, TraceLevel.Info)
	End Sub
	Public Overrides ReadOnly Property Title As String
		Get
			Return "Started executing new job."
		End Get
	End Property
End Class

Public Class JobCompletedFeed
	Inherits JobFeed
	Friend Sub New(job As Job, source As Object)
		MyBase.New(job, job.Configurator.Name, source, TraceLevel.Info)
	End Sub
	Public Overrides ReadOnly Property Title As String
		Get
			Return "Completed executing job."
		End Get
	End Property
End Class

Public Class JobFailedFeed
	Inherits JobFeed

	Friend Sub New(job As Job, exception As Exception, source As Object)
		' Only the exception's Message text is kept as the feed message.
		MyBase.New(job, exception.Message, source, TraceLevel.Error)
	End Sub
	Friend Sub New(job As Job, message As String, source As Object)
		MyBase.New(job, message, source, TraceLevel.Error)
	End Sub
	Public Overrides ReadOnly Property Title As String
		Get
			Return "Executing job failed."
		End Get
	End Property
End Class
Public Class JobCancelledFeed
	Inherits JobFeed

	Friend Sub New(job As Job, source As Object)
		' Cancellation is logged at Warning, not Error, which sets it apart from a failure.
		MyBase.New(job, job.Configurator.Name, source, TraceLevel.Warning)
	End Sub
	Public Overrides ReadOnly Property Title As String
		Get
			Return "Executing job was cancelled."
		End Get
	End Property
End Class
