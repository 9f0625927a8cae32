''' <summary>
''' Provides methods to display and manage help and documentation.
''' </summary>
Public Interface IHelpService


    ''' <summary>
    ''' Opens the help window.
    ''' </summary>
    Sub ShowHelp()

    ''' <summary>
    ''' Opens the help window to the specified topic.
    ''' </summary>
    ''' <param name="topic">Name of the topic.</param>
    Sub ShowHelp(topic As String)

    ''' <summary>
    ''' Opens the help window and navigates to the specified anchor link.
    ''' </summary>
    ''' <param name="topic">Topic to display.</param>
    ''' <param name="anchor">Name of the anchor link.</param>
    Sub ShowHelp(topic As String, anchor As String)

    ''' <summary>
    ''' Gets or sets a value to determine if the application should
    ''' display the help in an online browser or the vendor-specific 
    ''' help-viewer such as Compiled HTML help (CHM).
    ''' </summary>
    Property UseOnlineHelp() As Boolean

End Interface
