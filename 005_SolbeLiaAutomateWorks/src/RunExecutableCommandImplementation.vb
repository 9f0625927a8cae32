Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad


''' <summary>
''' Implementation of the command stars the executable.
''' </summary>
Public Class RunExecutableCommandImplementation
    Inherits RunCommandImplementation(Of Interfaces.Cad.RunExecutableCommand)
    ''' <summary>
    ''' Adds nothing; starting, polling, cancellation and exit-code checks all come from
    ''' RunCommandImplementation.
    ''' </summary>
    Friend Sub New(info As Interfaces.Cad.RunExecutableCommand)
        MyBase.New(info)
    End Sub
End Class
