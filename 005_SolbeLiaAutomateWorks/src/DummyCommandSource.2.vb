' Yields 50 placeholder commands, blocking the enumerating thread 250 ms before each and giving
' each a random delay.
Imports SolbeLia.Interfaces.Cad

Public Class DummyCommandSource
    Inherits CommandSource

    Public Overrides Iterator Function GetCommands() As IEnumerable(Of CommandInfo)
        Dim rng As New Random()

        For index As Integer = 1 To 50
            Threading.Thread.Sleep(250)
            ' NextDouble is in [0, 1), so CInt rounds the delay into 0 to 1000; for example,
            ' 0.9996 gives 1000.
            Dim delay As Integer = CInt(rng.NextDouble * 1000)


            Yield New DummyCommandInfo With {.Delay = delay}
        Next
    End Function
End Class
