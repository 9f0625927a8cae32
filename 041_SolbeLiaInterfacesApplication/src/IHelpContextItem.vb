''' <summary>
''' Item that names a help topic and can show that help itself.
''' </summary>
Public Interface IHelpContextItem
	ReadOnly Property HelpTopic As String
	Sub ShowHelp()
End Interface
