Imports System.Collections.ObjectModel
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports Newtonsoft.Json

Namespace SolbeLia.Library.Application

    Public Class TestConnectionCommand
        Inherits CommandPresenterBase

        Protected Async Overrides Function Execute() As Task
            Me._presenter.PortConnectionTestResults = New ObservableCollection(Of String)
            Me._presenter.IsTestRunning = True
            Me.CanExecute = False
            ' Removing the spaces lets "80, 443" parse as two ports. Entries that fail
            ' Int32.TryParse, such as the empty one in "80,,443", are skipped and add no result
            ' line.
            Me._presenter.Ports = Me._presenter.Ports.Replace(" ", "")
            Dim _sArray() As String = Me._presenter.Ports.Split(","c)
            For Each s As String In _sArray
                Dim _result As Int32
                If Int32.TryParse(s, _result) Then
                    Dim client As New TcpClient()
                    Try
                        Dim connection As Task = client.ConnectAsync(Me._presenter.Host, _result)
                        ' Each port gets 100 ms. A connection still pending after that counts as
                        ' failed, and the client is closed either way.
                        Await Task.WhenAny({connection, Task.Delay(100)})
                        client.Close()
                        If connection.IsFaulted Or Not connection.IsCompleted Then
                            Me._presenter.PortConnectionTestResults.Add(String.Format("Connection to port {0} failed.", s))
                        Else
                            Me._presenter.PortConnectionTestResults.Add(String.Format("Connection to port {0} succeeded!", s))
                        End If
                    Catch ex As Exception
                        ' Any exception stops the test for all remaining ports.
                        client.Close()
                        Me._presenter.PortConnectionTestResults.Add("Could not establish a connection to the specified port. Please try again.")
                        Exit For
                    End Try
                End If
            Next
            ' This is also reached after the Exit For in the catch, so the command becomes usable
            ' again.
            Me._presenter.IsTestRunning = False
            Me.CanExecute = True
        End Function

    End Class

End Namespace
