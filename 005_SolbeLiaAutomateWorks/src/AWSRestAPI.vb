Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application

''' <summary>
''' The AutomateWorks server the worker logs in to: its address, the credentials and the page where
''' users register.
''' </summary>
Public Class AWServerInfo
    Inherits ServerInfo

    Public ReadOnly Property RegistrationPath As String
        Get
            If BaseAddress Is Nothing Then Return String.Empty
            Return New Uri(BaseAddress, "register/").AbsoluteUri
        End Get
    End Property

    ''' <summary>
    ''' The page of the given job, relative to the server's address.
    ''' </summary>
    Public ReadOnly Property JobViewPath(jobId As Guid) As String
        Get
            Return String.Format("jobs/{0}/", jobId)
        End Get
    End Property

End Class

''' <summary>
''' Client of the AutomateWorks server's REST interface. It logs in with a token (LogIn throws
''' LoginFailedException when the server refuses the credentials) and then reads the user, submits
''' jobs and lists them.
''' </summary>
Public Class AWSRestAPI
    Inherits GarneRiaServicesWrapper

    Public Sub New(serverInfo As AWServerInfo)
        MyBase.New(serverInfo)
    End Sub

    ''' <summary>
    ''' The logged-in user; logs in first when needed.
    ''' </summary>
    Public Function GetUser() As User
        EnsureLoggedIn()
        Return GetJSON(Of User)("api/user/").Data
    End Function

    ''' <summary>
    ''' Submits a job; the server's job, with its id, is returned.
    ''' </summary>
    Public Function SubmitJob(request As JobRequest) As Job
        EnsureLoggedIn()
        Dim response = PostJSON(Of JobRequest, Job)("api/jobs/", request)
        If response.Data Is Nothing OrElse CInt(response.StatusCode) >= 400 Then
            Throw New InvalidOperationException(String.Format("The server did not accept the job ({0}).", response.StatusCode))
        End If
        Return response.Data
    End Function

    Public Function GetJobs() As Job()
        EnsureLoggedIn()
        Return If(GetJSON(Of Job())("api/jobs/").Data, New Job() {})
    End Function

    Private Sub EnsureLoggedIn()
        If Not IsLoggedIn() Then LogIn()
    End Sub

End Class

<DataContract>
Public Class User

    <DataMember(Name:="username")>
    Public Property UserName As String

    <DataMember(Name:="first_name")>
    Public Property FirstName As String

    <DataMember(Name:="last_name")>
    Public Property LastName As String

    <DataMember(Name:="email")>
    Public Property Email As String

End Class

''' <summary>
''' The configurator a job runs.
''' </summary>
<DataContract>
Public Class ConfiguratorInfo

    <DataMember(Name:="name")>
    Public Property Name As String

End Class

''' <summary>
''' A job to run on a worker: a configurator and the values of its input fields.
''' </summary>
<DataContract>
Public Class JobRequest

    <DataMember(Name:="configurator")>
    Public Property Configurator As ConfiguratorInfo

    <DataMember(Name:="inputs")>
    Public Property Inputs As New Dictionary(Of String, Object)

End Class

<DataContract>
Public Class Job

    <DataMember(Name:="id")>
    Public Property Id As Guid

    <DataMember(Name:="configurator")>
    Public Property Configurator As ConfiguratorInfo

    <DataMember(Name:="status")>
    Public Property Status As String

End Class
