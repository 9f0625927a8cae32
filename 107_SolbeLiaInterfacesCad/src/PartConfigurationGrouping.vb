''' <summary>
''' Grouping choices for part configurations; SeparateRows shares the value 2 with
''' GroupByPartNumber.
''' </summary>
Public Enum PartConfigurationGrouping
    GroupByDocumentName = 0
    GroupByConfigurationName = 1
    GroupByPartNumber = 2
    SeparateRows = GroupByPartNumber
End Enum
