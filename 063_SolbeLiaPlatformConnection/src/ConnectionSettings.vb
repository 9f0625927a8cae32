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
    ''' Never ends while BrokerUris has entries: after the last entry it starts BrokerUris again, enumerating it once per pass. Ends if a pass yields nothing.
    ''' Each entry must parse as an absolute URI.
    ''' </summary>
    Public Iterator Function LoopBrokerUrisForever() As IEnumerable(Of Uri)
        While True
            Dim yielded As Boolean = False
            For Each broker In BrokerUris
                yielded = True
                Yield New Uri(broker)
            Next
            If Not yielded Then Exit While
        End While
    End Function

End Class
