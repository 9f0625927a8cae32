Imports System.Threading
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' A source of commands that an engine runs: it also hands out the enumerator of its commands.
''' </summary>
Public MustInherit Class CommandSource
    Inherits SolbeLia.Interfaces.Cad.CommandSource

    ''' <summary>
    ''' Creates an enumerator over the commands to run; the token ends the enumeration early.
    ''' </summary>
    Public MustOverride Function CreateEnumerator(token As CancellationToken) As CommandEnumerator

End Class
