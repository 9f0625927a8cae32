' Stands in for the issue tracker's SOAP service (jirasoapservice-v2, RPC/encoded) that 026 JiraReleaseNotesQuery
' calls through JiraSoapServiceService: an HTTP listener on 127.0.0.1 that answers login, logout and the read calls
' of a release-notes query from the users, projects, versions and issues it holds.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml

''' <summary>
''' A record of the service, sent as xsi:type="beans:TypeName" with its fields in order.
''' </summary>
Public Class Bean
    Public ReadOnly TypeName As String
    Public ReadOnly Fields As New List(Of KeyValuePair(Of String, Object))

    ''' <param name="fields">Field names and values, alternately.</param>
    Public Sub New(typeName As String, ParamArray fields() As Object)
        Me.TypeName = typeName
        For i As Integer = 0 To fields.Length - 1 Step 2
            Me.Fields.Add(New KeyValuePair(Of String, Object)(CStr(fields(i)), fields(i + 1)))
        Next
    End Sub

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return Fields.First(Function(f) f.Key = name).Value
        End Get
    End Property
End Class

''' <summary>
''' An array of records of one type, sent as a SOAP-encoded array.
''' </summary>
Public Class BeanArray
    Public ReadOnly TypeName As String
    Public ReadOnly Items As Bean()

    Public Sub New(typeName As String, ParamArray items() As Bean)
        Me.TypeName = typeName
        Me.Items = items
    End Sub
End Class

Public Class JiraSoapStandIn
    Implements IDisposable

    Private Shared ReadOnly SoapEnv As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly SoapEnc As XNamespace = "http://schemas.xmlsoap.org/soap/encoding/"
    Private Shared ReadOnly Xsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
    Private Shared ReadOnly Xsd As XNamespace = "http://www.w3.org/2001/XMLSchema"
    Private Shared ReadOnly Beans As XNamespace = "http://beans.soap.rpc.jira.atlassian.com"
    Private Shared ReadOnly ServiceNs As XNamespace = "http://jira.example:8080/rpc/soap/jirasoapservice-v2"

    Private ReadOnly _listener As New HttpListener
    Private ReadOnly _thread As Thread
    Private _token As String

    Public ReadOnly Users As New Dictionary(Of String, String)
    Public ReadOnly Projects As New List(Of Bean)
    Public ReadOnly Versions As New Dictionary(Of String, BeanArray)
    Public ReadOnly Issues As New Dictionary(Of String, BeanArray)
    Public ReadOnly IssueTypes As New Dictionary(Of String, BeanArray)
    Public Property Statuses As BeanArray
    Public Property Resolutions As BeanArray

    Public ReadOnly Property Url As String

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Url = String.Format("http://127.0.0.1:{0}/rpc/soap/jirasoapservice-v2", port)
        _listener.Prefixes.Add(Url & "/")
        _listener.Start()
        _thread = New Thread(AddressOf Serve) With {.IsBackground = True}
        _thread.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim request As XDocument = XDocument.Load(context.Request.InputStream)
            Dim call_ As XElement = request.Root.Element(SoapEnv + "Body").Elements().First()
            Dim arguments As List(Of String) = call_.Elements().Select(Function(e) e.Value).ToList()
            Dim body As XElement
            Try
                body = New XElement(ServiceNs + (call_.Name.LocalName & "Response"),
                                    New XAttribute(SoapEnv + "encodingStyle", SoapEnc.NamespaceName),
                                    Encode(call_.Name.LocalName & "Return", Answer(call_.Name.LocalName, arguments)))
                context.Response.StatusCode = 200
            Catch ex As Exception
                body = New XElement(SoapEnv + "Fault",
                                    New XElement("faultcode", "soapenv:Server.userException"),
                                    New XElement("faultstring", ex.Message))
                context.Response.StatusCode = 500
            End Try
            Dim envelope As New XDocument(New XElement(SoapEnv + "Envelope",
                New XAttribute(XNamespace.Xmlns + "soapenv", SoapEnv.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "soapenc", SoapEnc.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "xsi", Xsi.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "xsd", Xsd.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "beans", Beans.NamespaceName),
                New XElement(SoapEnv + "Body", body)))
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting))
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function Answer(operation As String, arguments As List(Of String)) As Object
        If operation = "login" Then
            Dim password As String = Nothing
            If Not Users.TryGetValue(arguments(0), password) OrElse password <> arguments(1) Then
                Throw New InvalidOperationException("Invalid username or password.")
            End If
            _token = Guid.NewGuid().ToString("N")
            Return _token
        End If
        If _token Is Nothing OrElse arguments(0) <> _token Then
            Throw New InvalidOperationException("The session token is not valid.")
        End If
        Select Case operation
            Case "logout"
                _token = Nothing
                Return True
            Case "getProjectByKey"
                Return Projects.First(Function(p) CStr(p("key")) = arguments(1))
            Case "getVersions"
                Return Versions(arguments(1))
            Case "getIssuesFromJqlSearch"
                Return Issues(Regex.Match(arguments(1), "^project=(\w+)$").Groups(1).Value)
            Case "getIssueTypesForProject"
                Return IssueTypes(arguments(1))
            Case "getStatuses"
                Return Statuses
            Case "getResolutions"
                Return Resolutions
        End Select
        Throw New NotSupportedException(operation)
    End Function

    Private Shared Function Encode(name As String, value As Object) As XElement
        If value Is Nothing Then
            Return New XElement(name, New XAttribute(Xsi + "nil", "true"))
        ElseIf TypeOf value Is Bean Then
            Dim bean As Bean = DirectCast(value, Bean)
            Return New XElement(name, New XAttribute(Xsi + "type", "beans:" & bean.TypeName),
                                bean.Fields.Select(Function(f) Encode(f.Key, f.Value)))
        ElseIf TypeOf value Is BeanArray Then
            Dim array As BeanArray = DirectCast(value, BeanArray)
            Return New XElement(name, New XAttribute(Xsi + "type", "soapenc:Array"),
                                New XAttribute(SoapEnc + "arrayType", String.Format("beans:{0}[{1}]", array.TypeName, array.Items.Length)),
                                array.Items.Select(Function(i) Encode("item", i)))
        ElseIf TypeOf value Is String() Then
            Dim strings As String() = DirectCast(value, String())
            Return New XElement(name, New XAttribute(Xsi + "type", "soapenc:Array"),
                                New XAttribute(SoapEnc + "arrayType", String.Format("xsd:string[{0}]", strings.Length)),
                                strings.Select(Function(s) Encode("item", s)))
        ElseIf TypeOf value Is Boolean Then
            Return New XElement(name, New XAttribute(Xsi + "type", "xsd:boolean"), XmlConvert.ToString(CBool(value)))
        ElseIf TypeOf value Is Date Then
            Return New XElement(name, New XAttribute(Xsi + "type", "xsd:dateTime"), XmlConvert.ToString(CDate(value), XmlDateTimeSerializationMode.Utc))
        Else
            Return New XElement(name, New XAttribute(Xsi + "type", "xsd:string"), CStr(value))
        End If
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

End Class
