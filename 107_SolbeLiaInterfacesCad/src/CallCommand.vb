''' <summary>
''' Reuses every GotoCommand argument unchanged, tagged with the Call command type.
''' </summary>
<CommandType(CommandType.Call)>
<SelectionType(SelectionType.Unknown)>
Public Class CallCommand
    Inherits GotoCommand

End Class
