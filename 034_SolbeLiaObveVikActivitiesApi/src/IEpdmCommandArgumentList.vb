''' <summary>
''' The arguments of an EPDM add-in command, as handed to a workflow.
''' </summary>
Public Interface IEpdmCommandArgumentList
End Interface
