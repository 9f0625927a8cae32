Imports SolbeLia.Library.Types

Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Acts both as a command source and as a command factory.
''' </summary>
Partial Public Class ExcelCommandSource
    Inherits CommandSource
    Implements ICommandFactory

End Class
