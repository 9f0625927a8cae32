' Two DocumentFeed subclasses attach configuration objects to a feed that carries a document, a
' message, a source and a trace level. ReadConfigurationFeed can build its message from a
' configuration by walking up the parent chain, turning it into a root-first path separated by
' slashes, and adding the document's file name. Its longer constructor instead takes the message
' as given and stores previous, parent and child configurations. ActiveConfigurationFeed stores
' one active configuration and uses Verbose tracing unless a level is passed.
Imports System.Text
Imports SolbeLia.Interfaces.Cad

Public Class ReadConfigurationFeed : Inherits DocumentFeed : Implements IConfigurationFeed
	Public Sub New(configuration As IConfiguration)
		' The document, not the configuration, is the feed source. PreviousConfiguration,
		' ParentConfiguration and ChildConfiguration stay Nothing with this constructor.
		MyBase.New(configuration.Document, GetMessage(configuration), configuration.Document,
				   System.Diagnostics.TraceLevel.Info)

	End Sub
	Private Shared Function GetMessage(configuration As IConfiguration) As String
		' The file name is read before the loop, because the loop reassigns configuration until it
		' becomes Nothing.
		Dim fileName = configuration.Document.FileName
		' Walking ParentConfiguration goes from leaf to root, so the names are stacked to
		' reverse them. "/" is pushed only between levels, so the path never starts or ends
		' with one.
		Dim stack As New Stack(Of String)()
		' Example: leaf "B" whose parent is "A" pushes B, "/", A, which pops as "A/B" and gives
		' "Reading configuration A/B@file".
		Do While configuration IsNot Nothing
			' An empty or Nothing name becomes "(null)", so that level still has a place in the
			' path.
			stack.Push(If(String.IsNullOrEmpty(configuration.Name),
						  "(null)", configuration.Name))
			configuration = configuration.ParentConfiguration
			If configuration IsNot Nothing Then
				stack.Push("/")
			End If
		Loop
		Dim path As New StringBuilder()
		Do While stack.Count <> 0
			path.Append(stack.Pop())
		Loop
		Return $"Reading configuration {path.ToString()}@{fileName}"
	End Function

	Public Sub New(document As IDocument,
				   message As String,
				  source As Object,
				  traceLevel As System.Diagnostics.TraceLevel,
				  previousConfiguration As IConfiguration,
				  parentConfiguration As IConfiguration,
				  childConfiguration As IConfiguration)
		' The message and source are used exactly as passed, and GetMessage is not called.
		MyBase.New(document, message, source, traceLevel)
		Me._previousConfiguration = previousConfiguration
		Me._childConfiguration = childConfiguration
		Me._parentConfiguration = parentConfiguration
	End Sub

	''' <summary>
	''' These three fields are set only by the constructor and have no setters, so they cannot
	''' change after construction.
	''' </summary>
	Private _childConfiguration As IConfiguration
	Public ReadOnly Property ChildConfiguration As IConfiguration Implements IConfigurationFeed.ChildConfiguration
		Get
			Return Me._childConfiguration
		End Get
	End Property

	Private _parentConfiguration As IConfiguration
	Public ReadOnly Property ParentConfiguration As IConfiguration Implements IConfigurationFeed.ParentConfiguration
		Get
			Return Me._parentConfiguration
		End Get
	End Property

	Private _previousConfiguration As IConfiguration
	Public ReadOnly Property PreviousConfiguration As IConfiguration Implements IConfigurationFeed.PreviousConfiguration
		Get
			Return Me._previousConfiguration
		End Get
	End Property
End Class

Public Class ActiveConfigurationFeed : Inherits DocumentFeed : Implements IActiveConfigurationFeed

	Public Sub New(document As IDocument,
				   message As String,
				  source As Object,
				  activeConfiguration As IConfiguration)
		' The trace level defaults to Verbose.
		Me.New(document, message, source, System.Diagnostics.TraceLevel.Verbose, activeConfiguration)
	End Sub

	Public Sub New(document As IDocument,
				   message As String,
				  source As Object,
				  traceLevel As System.Diagnostics.TraceLevel,
				  activeConfiguration As IConfiguration)
		MyBase.New(document, message, source, traceLevel)
		Me._activeConfiguration = activeConfiguration
	End Sub
	''' <summary>
	''' This field is set only by the constructor and is exposed read-only.
	''' </summary>
	Private _activeConfiguration As IConfiguration
	Public ReadOnly Property ActiveConfiguration As IConfiguration Implements IActiveConfigurationFeed.ActiveConfiguration
		Get
			Return Me._activeConfiguration
		End Get
	End Property

End Class
