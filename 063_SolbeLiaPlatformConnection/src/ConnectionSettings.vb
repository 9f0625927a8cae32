#Region "import namespaces"
Imports System.Collections.Generic
#End Region

Public Class ConnectionSettings

    Public Property BrokerUris As IEnumerable(Of String)
    Public Property AgentId As String
    Public Property Password As String
    Public Property SecurityContext As String
    Public Property TenantId As String

    ''' <summary>
    ''' Never ends: after the last entry it starts BrokerUris again, enumerating it once per pass.
    ''' Each entry must parse as an absolute URI.
    ''' </summary>
    Public Iterator Function LoopBrokerUrisForever() As IEnumerable(Of Uri)
        While True
            For Each broker In BrokerUris
                Yield New Uri(broker)
            Next
        End While
    End Function

End Class
