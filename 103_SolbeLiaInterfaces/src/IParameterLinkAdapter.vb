' Selection-based adapter that reads parameter link values by link type or by link item, and lists
' a selection's parameters.
Imports SolbeLia.Library.Xml

Public Interface IParameterLinkAdapter
    Inherits IParameterLinkSource

    Property Selection As ISelection

    Function GetValue(ByVal type As ParameterLinkType) As ParameterValue
    Function GetValue(ByVal item As ParameterLinkItem) As ParameterValue

    Function GetParameters(ByVal selection As ISelectionInfo) As ParameterInfoCollection

End Interface
