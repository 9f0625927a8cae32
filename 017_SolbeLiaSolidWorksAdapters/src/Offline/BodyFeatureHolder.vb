' Represents a body feature offline and adds nothing to the base feature holder, passing its info,
' document and parent straight through.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Diagnostics

Namespace Offline
Public Class BodyFeatureHolder
    Inherits Adapters.FeatureHolder

    Friend Sub New(ByVal info As IFeatureInfo, _
                   ByVal parentDocument As DocumentHolder, _
                   ByVal parentFeature As FeatureHolder)
        MyBase.New(info, parentDocument, parentFeature)
    End Sub

End Class
End Namespace
