' Named configuration exposing its own set of properties.
Imports System.Collections.Generic

Public Interface IPDMWConfiguration

    ReadOnly Property Name As String
    ReadOnly Property Properties As IEnumerable(Of IPDMWProperty)

End Interface
