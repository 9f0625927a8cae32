''' <summary>
''' Returns an add-in object looked up by its class name.
''' </summary>
Public Interface IAddinService
    Function GetAddinObject(ByVal className As String) As Object
End Interface
