' Represents the document's summary information as a feature offline, adding no behaviour beyond
' the base FeatureHolder.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Diagnostics

Namespace Offline
Public Class SummaryInfoFeatureHolder
    Inherits FeatureHolder

    Friend Sub New(ByVal info As IFeatureInfo, _
                   ByVal parentDocument As DocumentHolder, _
                   ByVal parentFeature As FeatureHolder)
        MyBase.New(info, parentDocument, parentFeature)
    End Sub

End Class
End Namespace
