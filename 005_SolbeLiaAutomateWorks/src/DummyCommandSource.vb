' Supplies test command data: a private iterator yields fifty DummyCommandInfo items, blocking the
' calling thread 250 ms before each.
Imports SolbeLia.Interfaces.Cad

Public Class DummyCommandSource
  Inherits CommandSource

  Public Overrides Function GetEnumerator() As IEnumerator(Of Interfaces.Cad.CommandInfo)

  End Function

  Private Iterator Function Test() As IEnumerable(Of Interfaces.Cad.CommandInfo)
    Dim r As New Random()
    Const NUMBER_OF_LOOPS As Integer = 50
    For i = 1 To NUMBER_OF_LOOPS
      Threading.Thread.Sleep(250)
      ' CInt rounds, so Delay ranges from 0 to 1000.
      Dim sleepy As Integer = CInt(r.NextDouble() * 1000)
      Yield New DummyCommandInfo() With {
          .Delay = sleepy
      }

    Next
  End Function
End Class
