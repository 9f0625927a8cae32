''' <summary>
''' Key is the identifier and must be unique among available modes. ModeType is the type to
''' create. Name, Description, ToolTip and IconResourceKey are display data only.
''' </summary>
Public Interface IApplicationModeDescriptor

    ''' <summary>
    ''' Gets the unique name (or keys) that identifies the mode. 
    ''' </summary>
    ReadOnly Property Key As String

    ''' <summary>
    ''' Gets the type of mode.
    ''' </summary>
    ReadOnly Property ModeType As Type

    ''' <summary>
    ''' Gets the attribute describing the mode.
    ''' </summary>
    ReadOnly Property ModeAttribute As ModeAttribute

    ''' <summary>
    ''' Gets the mode's name.
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' Gets the mode's description.
    ''' </summary>
    ReadOnly Property Description As String

    ''' <summary>
    ''' Gets the mode's tooltip text.
    ''' </summary>
    ReadOnly Property ToolTip As String

    ''' <summary>
    ''' Gets the key used to retrieve the mode's icon.
    ''' </summary>
    ReadOnly Property IconResourceKey As String

End Interface
