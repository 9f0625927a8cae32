''' <summary>
''' One argument of an EPDM add-in command, as handed to a workflow.
''' </summary>
Public Interface IEpdmCommandArgument
End Interface
