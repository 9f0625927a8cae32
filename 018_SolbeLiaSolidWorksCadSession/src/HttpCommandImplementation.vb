' Base for commands whose data implements IHttpCommand; it only constrains the type and forwards
' construction.
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.SolidWorks.CadSession
Public MustInherit Class HttpCommandImplementation(Of T As {Command, IHttpCommand})
    Inherits TypedCommandImplementation(Of T)

    Protected Sub New(info As T)
        MyBase.New(info)
    End Sub
End Class
End Namespace
