''' <summary>
''' The licensed applications of the suite, as the licensing identity of an application.
''' </summary>
Public Enum Application
    AutomateWorks
End Enum
