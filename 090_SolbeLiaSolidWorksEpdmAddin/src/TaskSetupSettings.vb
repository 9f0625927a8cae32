' Holds one task definition alongside a sequence of task definitions.
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService

Public Class TaskSetupSettings
    Public Property TaskDefinition As TaskDefinition
    Public Property TaskDefinitions As IEnumerable(Of TaskDefinition)
End Class
