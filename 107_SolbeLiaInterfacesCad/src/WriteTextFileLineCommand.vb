' Append-text command of the WriteLine type, with no members of its own.
Imports System.Runtime.Serialization

<DataContract>
<CommandType(CommandType.WriteLine)>
<SelectionType(SelectionType.Unknown)>
Public Class WriteTextFileLineCommand
    Inherits AppendTextFileCommand

End Class
