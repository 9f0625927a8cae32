''' <summary>
''' Base of the objects this library reads from a Workgroup PDM vault.
''' </summary>
Public MustInherit Class PDMWObject
    Implements ObveVik.Activities.Api.IPDMWObject
End Class
