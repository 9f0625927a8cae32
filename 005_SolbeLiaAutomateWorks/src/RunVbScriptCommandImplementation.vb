Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad


''' <summary>
''' Implementation of the command that stars the vb executable.
''' </summary>
Public Class RunVbScriptCommandImplementation
    Inherits RunCommandImplementation(Of Interfaces.Cad.RunVbScriptCommand)
    ''' <summary>
    ''' Scripts reuse the same start, poll, cancellation and exit-code logic as executables.
    ''' </summary>
    Friend Sub New(info As Interfaces.Cad.RunVbScriptCommand)
        MyBase.New(info)
    End Sub
End Class
