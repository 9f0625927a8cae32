''' <summary>
''' Interface for Configuration information
''' </summary>
Public Interface IConfigurationInfo

    ''' <summary>
    ''' The name of this configuration object 
    ''' </summary>
    ReadOnly Property Name As String

End Interface
