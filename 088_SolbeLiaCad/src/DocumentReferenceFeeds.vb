Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Lang

Public Class StartReadingReferencesFeed : Inherits DocumentFeed

	Public Sub New(configuration As IConfiguration)
		MyBase.New(configuration.Document,
				   $"Starting to read references in {configuration.Name}@{configuration.Document.FileName}",
				   configuration,
				   System.Diagnostics.TraceLevel.Info)
		Me._configuration = configuration
	End Sub

	Private _configuration As IConfiguration
	Public ReadOnly Property Configuration As IConfiguration
		Get
			Return Me._configuration
		End Get
	End Property

End Class

Public Class FinishReadingReferencesFeed : Inherits DocumentFeed

	Public Sub New(configuration As IConfiguration)
		MyBase.New(configuration.Document,
				   $"Finished reading references in {configuration.Name}@{configuration.Document.FileName}",
				   configuration,
				   System.Diagnostics.TraceLevel.Info)
		Me._configuration = configuration
	End Sub

	Private _configuration As IConfiguration
	Public ReadOnly Property Configuration As IConfiguration
		Get
			Return Me._configuration
		End Get
	End Property

End Class

''' <summary>
''' This is logged at Verbose, below the Info level of the start and finish feeds. The document
''' is passed in separately rather than taken from the configuration. The reference must not be
''' Nothing, because its Name goes into the message.
''' </summary>
Public Class DocumentReferenceFeed : Inherits DocumentFeed : Implements IDocumentUpdateFeed

	Public Sub New(document As IDocument,
				   configuration As IConfiguration,
				   reference As IDocumentReference)

		MyBase.New(document,
				   $"Found document reference {reference.Name}",
				   configuration,
				   System.Diagnostics.TraceLevel.Verbose)
		Me._configuration = configuration
		Me._reference = reference
	End Sub

	Private _configuration As IConfiguration
	Public ReadOnly Property Configuration As IConfiguration
		Get
			Return Me._configuration
		End Get
	End Property

	Private _reference As IDocumentReference
	Public ReadOnly Property Reference As IDocumentReference
		Get
			Return Me._reference
		End Get
	End Property

End Class
