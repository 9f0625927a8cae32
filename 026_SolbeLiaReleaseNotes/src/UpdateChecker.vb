Imports System
Imports System.IO
Imports System.Net
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading
Imports System.Windows
Imports System.Xml.XPath
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Schema
Imports System.Diagnostics
Imports System.ComponentModel

Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Library.Xml

''' <summary>
''' Polls the release-notes URI on a timer and publishes the newest version, whether it is newer
''' than the installed one, and its closed issues as dependency properties.
''' </summary>
Public Class UpdateChecker
  Inherits DependencyObject
  Implements IDisposable

#Region "Dependency properties"
  ''' <summary>
  ''' True if update checking is disabled
  ''' </summary>
  Public Shared ReadOnly IsDisabledProperty As DependencyProperty = DependencyProperty.Register("IsDisabled", GetType(Boolean), GetType(UpdateChecker), New FrameworkPropertyMetadata(False))

  ''' <summary>
  ''' True if current version is older than latest
  ''' </summary>
  Public Shared ReadOnly UpdateExistsProperty As DependencyProperty = DependencyProperty.Register("UpdateExists", GetType(Boolean), GetType(UpdateChecker), New FrameworkPropertyMetadata(False))

  ''' <summary>
  ''' Holds the latest version
  ''' </summary>
  Public Shared ReadOnly LatestVersionProperty As DependencyProperty = DependencyProperty.Register("LatestVersion", GetType(Version), GetType(UpdateChecker), New FrameworkPropertyMetadata(Nothing))

  ''' <summary>
  ''' Holds the closed issues for the latest version
  ''' </summary>
  Public Shared ReadOnly ClosedIssuesProperty As DependencyProperty = DependencyProperty.Register("ClosedIssues", GetType(IEnumerable(Of Issue)), GetType(UpdateChecker), New FrameworkPropertyMetadata(Nothing))
#End Region

#Region "ctor"
  Public Sub New(uri As Uri, currentVersion As Version)
    ' The first check and every later check both default to one minute.
    Me.New(uri, currentVersion, TimeSpan.FromMinutes(1), TimeSpan.FromMinutes(1))
  End Sub
  Public Sub New(uri As Uri, currentVersion As Version, initialInterval As TimeSpan, checkInterval As TimeSpan, schemaSource As ISchemaSource)
    _uri = uri
    _currentVersion = currentVersion
    _checkInterval = checkInterval
    ' The timer fires first after initialInterval, and the first Elapsed switches it to
    ' checkInterval. Nothing polls until Start is called.
    _timer = New System.Timers.Timer(initialInterval.TotalMilliseconds)
    _schemaSource = schemaSource
    ' Start with an empty list rather than Nothing, so bindings to ClosedIssues see no issues
    ' before the first refresh.
    Me.SetClosedIssues(New List(Of Issue))
  End Sub
  Public Sub New(uri As Uri, currentVersion As Version, initialInterval As TimeSpan, checkInterval As TimeSpan)
    Me.New(uri, currentVersion, initialInterval, checkInterval, New SchemaSource())
  End Sub
#End Region

#Region "Fields"
  Private _schemaSource As ISchemaSource
  Private _stylesheetSource As IStyleSheetSource = New ResourceStyleSheetSource(Me)
  Private WithEvents _timer As System.Timers.Timer
  Private _currentVersion As Version
  Private _uri As Uri
  Private _checkInterval As TimeSpan
  Private _document As XDocument
#End Region

#Region "Properties"
  ''' <summary>
  ''' The current version info
  ''' </summary>
  Public ReadOnly Property CurrentVersion As Version
    Get
      Return _currentVersion
    End Get
  End Property
  ''' <summary>
  ''' The Uri to the last release notes that will be used to determine the latest versions
  ''' </summary>
  Public ReadOnly Property Uri As Uri
    Get
      Return _uri
    End Get
  End Property
  ''' <summary>
  ''' The interval that indicates how often the updater polls for updates
  ''' </summary>
  Public ReadOnly Property CheckInterval As TimeSpan
    Get
      Return _checkInterval
    End Get
  End Property

  Public Property IsDisabled As Boolean
    Get
      Return GetValue(IsDisabledProperty)
    End Get
    Set(value As Boolean)
      SetValue(IsDisabledProperty, value)
    End Set
  End Property
  Public Property UpdateExists As Boolean
    Get
      Return GetValue(UpdateExistsProperty)
    End Get
    Set(value As Boolean)
      SetValue(UpdateExistsProperty, value)
    End Set
  End Property
  Private Sub SetUpdateExists(value As Boolean)
    ' Elapsed runs on a thread-pool thread, but dependency properties may only be set on the
    ' dispatcher thread. Off that thread the call is re-entered through Invoke, which blocks
    ' until the dispatcher has run it.
    If Thread.CurrentThread Is Me.Dispatcher.Thread Then
      SetValue(UpdateExistsProperty, value)
    Else
      Me.Dispatcher.Invoke(New Action(Of Boolean)(AddressOf SetUpdateExists), value)
    End If
  End Sub

  Public ReadOnly Property LatestVersion As Version
    Get
      Return GetValue(LatestVersionProperty)
    End Get
  End Property
  Private Sub SetLatestVersion(value As Version)
    ' Marshalled to the dispatcher thread the same way as SetUpdateExists.
    If Thread.CurrentThread Is Me.Dispatcher.Thread Then
      SetValue(LatestVersionProperty, value)
    Else
      Me.Dispatcher.Invoke(New Action(Of Version)(AddressOf SetLatestVersion), value)
    End If
  End Sub

  Public ReadOnly Property ClosedIssues As IEnumerable(Of Issue)
    Get
      Return GetValue(ClosedIssuesProperty)
    End Get
  End Property
  Private Sub SetClosedIssues(value As IEnumerable(Of Issue))
    ' Marshalled to the dispatcher thread the same way as SetUpdateExists.
    If Thread.CurrentThread Is Me.Dispatcher.Thread Then
      SetValue(ClosedIssuesProperty, value)
    Else
      Me.Dispatcher.Invoke(New Action(Of IEnumerable(Of Issue))(AddressOf SetClosedIssues), value)
    End If
  End Sub
#End Region

#Region "Methods"
  ''' <summary>
  ''' Downloads and parses the notes, updates the three properties, and returns True only when the
  ''' newest version is greater than CurrentVersion. Network, XML and version-parse errors
  ''' propagate to the caller; the timer handler traces them.
  ''' </summary>
  Public Function Refresh() As Boolean

    '
    ' Namespaces
    '
    Dim storageNS As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd")
    Dim defaultNS As XNamespace = XNamespace.Get("")

    '
    ' Names
    '
    Dim versionName As XName = storageNS.GetName("Version")
    Dim versionsName As XName = storageNS.GetName("Versions")
    ' Description is an unqualified attribute, so it lives in the empty namespace, unlike the
    ' elements.
    Dim descriptionName As XName = defaultNS.GetName("Description")
    Dim issuesName As XName = storageNS.GetName("Issues")
    Dim issueName As XName = storageNS.GetName("Issue")
    Dim fixVersionName As XName = storageNS.GetName("FixVersion")

    StructuredTraceSource.Instance.Enter()

    StructuredTraceSource.Instance.TraceInformation("Checking for updates...")

    '
    ' Create the return value
    '
    Dim hasUpdate As Boolean = False

    '
    ' HTTP wise: Download the release notes
    '
    Dim request As HttpWebRequest = DirectCast(HttpWebRequest.Create(_uri), HttpWebRequest)
    ' Each poll opens its own connection, and that connection is not kept open for the next
    ' poll.
    request.KeepAlive = False
    request.Method = "GET"
    Dim response As HttpWebResponse = DirectCast(request.GetResponse, HttpWebResponse)
    Dim responseStream As New IO.StreamReader(response.GetResponseStream)

    Try
      '
      ' Create a document and load the release notes into it
      '
      Dim notesDocument As New ReleaseNotesDocument(_schemaSource, _stylesheetSource)
      Dim reader As New XmlTextReader(responseStream)
      ' With no resolver, DTDs and external entities referenced by the downloaded XML are not
      ' fetched.
      reader.XmlResolver = Nothing
      Dim loadResult As ConversionResult = notesDocument.Load(reader)

      '
      ' Keep the document for later
      '
      _document = notesDocument.Document
    Catch ex As Exception
      Throw
    Finally
      ' Closing the response also releases the stream the reader used. This happens in Finally
      ' so that a failed load still frees the connection.
      response.Close()
    End Try

    '
    ' Get the latest version
    '
    Dim latestVersionXElement As XElement = _document.Root.Elements(versionsName).First.Elements(versionName).First
    ' Only the first Version of the first Versions element is taken as the newest, so the notes
    ' must list the newest version first. Description text that Version cannot parse, such as
    ' "1.2 beta", throws.
    Dim newestVersion As New Version(latestVersionXElement.Attribute(descriptionName).Value)
    hasUpdate = newestVersion > Me.CurrentVersion

    '
    ' Create the return value
    '
    Dim issues As IEnumerable(Of Issue) = New List(Of Issue)

    '
    ' Get the closed issues for the latest version
    '
    If hasUpdate Then
      ' Issues are read only when there is an update; otherwise ClosedIssues is reset to empty.
      ' Only the first Issues element is used. Issues sit at the root, as the query writes them,
      ' and name the versions they are fixed in by Id.
      If _document.Root.Elements(issuesName).Count > 0 Then
        ' The query is deferred over the ToList snapshot, so new Issue objects are built each
        ' time ClosedIssues is enumerated.
        issues = (From i In _document.Root.Elements(issuesName).First.Elements(issueName).ToList _
                     Where i.Elements(fixVersionName).Any(Function(f) f.@VersionRef = latestVersionXElement.@Id) _
                     Select New Issue(i))
      End If
    End If

    '
    ' Keep the properties in sync
    '
    SetLatestVersion(newestVersion)
    SetUpdateExists(hasUpdate)
    SetClosedIssues(issues)

    StructuredTraceSource.Instance.Leave()

    '
    ' Return flag to indicate if an update is available
    '
    Return hasUpdate

  End Function
  Private Shared Function Compare(version1 As String, version2 As String) As Integer
    '
    ' Break the passed versions up in components separated by dots
    '
    Dim q1 As New Queue(Of String)(version1.Split({"."c}))
    Dim q2 As New Queue(Of String)(version2.Split({"."c}))

    Dim comparison As Integer = 0

    '
    ' Process ...
    '
    While True
      Dim i1 As Integer = Integer.Parse(q1.Dequeue)
      Dim i2 As Integer = Integer.Parse(q2.Dequeue)

      comparison = i2 - i1

      '
      ' ... until a difference is found, or one of the version strings is exhausted.
      '
      If (comparison <> 0) Or _
         (q1.Count = 0) Or _
         (q2.Count = 0) Then
        Exit While
      End If
    End While

    Return comparison
  End Function

  Public Sub Start()
    _timer.Start()
  End Sub

  Public Sub ShutDown()
    _timer.Stop()
  End Sub

  ''' <summary>
  ''' The interval is reset before Refresh runs, so even a failing first check moves the timer to
  ''' checkInterval.
  ''' </summary>
  Private Sub _timer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _timer.Elapsed

    Try
      '
      ' Reset timer interval to the designated check interval so the timer doesn't run at
      ' the initial check interval.
      '
      _timer.Interval = _checkInterval.TotalMilliseconds

      '
      ' Check for updates
      '
      If Me.Refresh Then
        ' Polling stops once an update is found, and Start must be called again to resume it.
        Me.ShutDown()
      End If

    Catch ex As Exception
      ' Errors are only traced, so the timer keeps firing and retries after checkInterval.
      StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, "Exception occured while refreshing UpdateChecker: " & ex.Message)
    End Try

  End Sub

#Region " IDisposable Support "

  ' To detect redundant calls
  Private disposedValue As Boolean = False

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        Me.ShutDown()
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region
#End Region

End Class

''' <summary>
''' Wraps one Issue element, and every property reads that element again on each call.
''' </summary>
Public Class Issue
  Friend Sub New(source As XElement)
    _source = source
  End Sub
  Private _source As XElement

  ''' <summary>
  ''' The unqualified Id attribute; it is Nothing when the attribute is absent.
  ''' </summary>
  Public ReadOnly Property Id As String
    Get
      '
      ' Annotation namespace
      '
      Dim defaultNS As XNamespace = XNamespace.Get("")

      '
      ' Annotation names
      '
      Dim idName As XName = defaultNS.GetName("Id")

      '
      ' Return the id of the issue
      '
      Return _source.Attribute(idName)
    End Get
  End Property
  ''' <summary>
  ''' Summary is a namespaced child element. When there is more than one, only the first one's
  ''' text is used; when there is none, the result is an empty string.
  ''' </summary>
  Public ReadOnly Property Summary As String
    Get
      '
      ' Annotation namespace
      '
      Dim storageNS As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd")

      '
      ' Annotation names
      '
      Dim summaryName As XName = storageNS.GetName("Summary")

      '
      ' The default value to return
      '
      Dim summaryText As String = String.Empty

      '
      ' Return the summary for the issue
      '
      If _source.Elements(summaryName).Count > 0 Then
        summaryText = _source.Elements(summaryName).Value
      End If
      Return summaryText
    End Get
  End Property

  ''' <summary>
  ''' The unqualified Type attribute; it is Nothing when the attribute is absent.
  ''' </summary>
  Public ReadOnly Property IssueType As String
    Get
      '
      ' Annotation namespace
      '
      Dim defaultNS As XNamespace = XNamespace.Get("")

      '
      ' Annotation names
      '
      Dim issueTypeName As XName = defaultNS.GetName("Type")

      '
      ' Return the type of the issue
      '
      Return _source.Attribute(issueTypeName)
    End Get
  End Property

End Class
