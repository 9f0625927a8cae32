''' <summary>
''' A running CAD application session, as handed to workflow activities.
''' </summary>
Public Interface ICadSession
End Interface
