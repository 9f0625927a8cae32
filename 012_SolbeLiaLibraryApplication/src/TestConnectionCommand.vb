Imports System.Collections.ObjectModel
Imports SolbeLia.Interfaces.Application
Imports System.Net.Sockets

Namespace SolbeLia.Library.Application
''' <summary>
''' Attempts a TCP connection to each listed port on the presenter's host and appends one result
''' line per port.
''' </summary>
Public Class TestConnectionCommand
    Inherits CommandPresenterBase

    'Declared variables
    Dim _presenter As PortConfigurationTestViewPresenter

    'Constructor pulling in the application and presenter from the View
    Public Sub New(ByVal application As IApplication, ByVal presenter As PortConfigurationTestViewPresenter)
        MyBase.New(application)
        _presenter = presenter
    End Sub

    'Always able to execute because we want port tests to always be able to happen even if we lose connection
    Protected Overloads Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Async Sub: the caller resumes at the first Await. Progress is visible only through
    ''' IsTestRunning, CanExecute and the results collection.
    ''' </summary>
    Protected Overrides Async Sub DoExecute(ByVal parameter As Object)
        'get rid of any outdated test results
        _presenter.PortConnectionTestResults = New ObservableCollection(Of String)()

        'telling the presenter that the test is running (grabbed by the designer to toggle visibility of many UI elements))
        _presenter.IsTestRunning = True

        'setting the execution to false so that the form cannot be closed while the test is running
        Me.CanExecute = False

        'eliminating the spaces within the port text (whitespace between numbers in UI)
        Me._presenter.Ports = Me._presenter.Ports.Replace(" ", "")

        'split up the comma seperated ports into a string array
        Dim thePorts As String() = Me._presenter.Ports.Split(","c)

        'for each number in the array of ports, try to connect to the presenter's host name
        For Each thePort As String In thePorts
            ' After spaces are removed and the text is split on commas, " 80, 443,x" gives "80",
            ' "443" and "x". Non-numeric and empty entries are skipped without a result line.
            Dim tmpPort As Integer

            'if the number within the array is an integer, try to make the call. otherwise, continue iterating 
            If Int32.TryParse(thePort, tmpPort) Then
                'tries to asynchronously call client with the host and port specified. 
                Dim theClient As New TcpClient()
                Try
                    Dim connectTask = theClient.ConnectAsync(_presenter.Host, tmpPort)
                    ' Each port gets 100 ms. A connect still pending then is closed and counted as
                    ' failed, so a reply after 150 ms reports failure while one after 50 ms
                    ' succeeds.
                    Await Threading.Tasks.Task.WhenAny(connectTask, Threading.Tasks.Task.Delay(100))
                    theClient.Close()
                    If connectTask.IsFaulted Or (Not connectTask.IsCompleted) Then
                        _presenter.PortConnectionTestResults.Add(String.Format("Connection to port {0} failed.", thePort))
                    Else
                        'if connected successfully, give the user the news
                        _presenter.PortConnectionTestResults.Add(String.Format("Connection to port {0} succeeded!", thePort))
                    End If

                    'if wrong ports are placed in the port box, a message is given to the user.
                Catch ex As Exception
                    ' Any exception ends the run; the remaining ports are not tried.
                    theClient.Close()
                    _presenter.PortConnectionTestResults.Add("Could not establish a connection to the specified port. Please try again.")
                    Exit For
                End Try
            End If
        Next thePort
        _presenter.IsTestRunning = False
        Me.CanExecute = True
    End Sub
End Class
End Namespace
