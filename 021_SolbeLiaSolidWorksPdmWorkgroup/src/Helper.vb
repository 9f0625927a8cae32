' Factory that hands callers a new vault connection behind its interface.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Cad.Document


Public Class Helper
       Public Shared Function CreateConnection() As IPDMWVaultConnection
           Return New PDMWVaultConnection()
       End Function
	

End Class
