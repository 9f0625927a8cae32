''' <summary>
''' Mutable bundle of one file, a list of configurations and a list of variable value pairs.
''' </summary>
Public Interface IEpdmBatchUpdateData
    Property File As IEpdmFile
    Property Configurations As List(Of IEpdmConfiguration)
    Property VariableValues As List(Of VariableValuePair)
End Interface
