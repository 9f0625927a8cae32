' Declares a command source that also implements ICommandFactory.
Option Strict On

Imports SolbeLia.Interfaces.Cad

Public Class ExcelCommandSource
  Inherits CommandSource
  Implements ICommandFactory
  Public Overrides Function GetEnumerator() As IEnumerator(Of CommandInfo)

  End Function

End Class
