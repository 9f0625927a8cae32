' Three contracts extend IDefaultValueProvider with text lookups for default values: a sequence's
' next number, the document's model, configuration, separator and cut-list names, and today's or a
' given date.
Namespace SolbeLia.ObveVik
  Public Interface INumberSequenceDefaultValueProvider
    Inherits IDefaultValueProvider

    Function GetNextNumber() As String

  End Interface

  Public Interface IDocumentExpressionDefaultValueProvider
    Inherits IDefaultValueProvider
    Function GetModelFileName() As String
    Function GetConfigurationName() As String
    Function GetConfigurationSeparator() As String
    Function GetCutListItemName() As String
  End Interface

  Public Interface IDateDefaultValueProvider
    Inherits IDefaultValueProvider
    Function GetTodayDate() As String
    Function GetDate(d As DateTime) As String
  End Interface

End Namespace
