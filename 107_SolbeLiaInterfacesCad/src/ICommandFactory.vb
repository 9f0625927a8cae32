''' <summary>
''' Maps the serializable Command description to an executable CommandImplementation.
''' </summary>
Public Interface ICommandFactory

    ''' <summary>
    ''' Creates a command to execute from specified information.
    ''' </summary>
    Function CreateCommand(info As Command) As CommandImplementation

End Interface
