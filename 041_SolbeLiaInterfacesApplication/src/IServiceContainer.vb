''' <summary>
''' Returns Nothing for an unregistered service, so check the result. The T As Class constraint
''' is what allows that Nothing return.
''' </summary>
Public Interface IServiceContainer

    ''' <summary>
    ''' Gets a reference to a service.
    ''' </summary>
    ''' <typeparam name="T">Type of the service.</typeparam>
    ''' <returns>
    ''' A reference to the service or NULL (Nothing) if the requested service does not exist.
    ''' </returns>
    Function GetService(Of T As Class)() As T

End Interface
