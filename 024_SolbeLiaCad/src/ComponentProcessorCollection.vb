' Read-only view over a processor list, used for a processor's pre-processor and post-processor
' chains.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Public Class ComponentProcessorCollection
    Inherits ReadOnlyCollection(Of ComponentProcessor)

    Public Sub New(ByVal list As IList(Of ComponentProcessor))
        MyBase.New(list)
    End Sub

End Class
