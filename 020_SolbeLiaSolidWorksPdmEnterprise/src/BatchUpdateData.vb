Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' The values to write to one file, and the configurations to write them to, for
''' Vault.BatchUpdateVariables.
''' </summary>
Public Class BatchUpdateData
    Implements IEpdmBatchUpdateData

    Public Property File As IEpdmFile Implements IEpdmBatchUpdateData.File
    Public Property Configurations As New List(Of IEpdmConfiguration) Implements IEpdmBatchUpdateData.Configurations
    Public Property VariableValues As New List(Of VariableValuePair) Implements IEpdmBatchUpdateData.VariableValues
End Class
