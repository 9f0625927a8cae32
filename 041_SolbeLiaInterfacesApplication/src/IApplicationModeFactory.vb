''' <summary>
''' The filter given to Initialize limits which descriptors GetAvailableModes returns. When no
''' filter is given, the App.config value is used instead. The Filter property reports the value
''' in effect. CreateMode takes one of the returned descriptors.
''' </summary>
Public Interface IApplicationModeFactory

    ''' <summary>
    ''' Gets the string used to filter available modes.
    ''' </summary>
    ReadOnly Property Filter As String

    ''' <summary>
    ''' Initializes the factory.
    ''' </summary>
    ''' <param name="filter">
    ''' Optional string used to filter available modes. If this parameter is
    ''' not specified, the value retrieved from the App.config file is used. 
    ''' </param>
    Sub Initialize(filter As String)

    ''' <summary>
    ''' Gets a list containing descriptors for all available modes.
    ''' </summary>
    ''' <returns>
    ''' An enumerable list containing descriptors for all available modes.
    ''' </returns>
    Function GetAvailableModes() As IApplicationModeDescriptor()

    ''' <summary>
    ''' Creates the specified mode.
    ''' </summary>
    ''' <param name="descriptor">The descriptor of the mode to be created.</param>
    ''' <returns>
    ''' Reference to the new mode.
    ''' </returns>
    Function CreateMode(descriptor As IApplicationModeDescriptor) As IApplicationMode

End Interface
