' Append-text command of the Write type, with no members of its own.
Imports System.Runtime.Serialization

<DataContract>
<CommandType(CommandType.Write)>
<SelectionType(SelectionType.Unknown)>
Public Class WriteTextFileCommand
    Inherits AppendTextFileCommand

End Class
