' Abstract CommandEnumerator subtype that adds no members, so derived classes inherit the base
' behaviour unchanged.
Imports SolbeLia.Interfaces.Cad

Public MustInherit Class AutomateWorksCommandEnumerator
    Inherits CommandEnumerator

End Class
