''' <summary>
''' Enumeration of different entities processed by the system
''' </summary>
Public Enum EntityType As Integer
    ''' <summary>
    ''' Feature is zero, so an unset EntityType reads as Feature rather than an unknown value.
    ''' </summary>
    Feature
    Parameter
    Configuration
End Enum
