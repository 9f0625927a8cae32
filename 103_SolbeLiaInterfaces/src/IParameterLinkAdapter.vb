Imports SolbeLia.Library.Xml

Public Interface IParameterLinkAdapter

    Property Selection As ISelection

    ReadOnly Property ParameterLinks As System.Collections.Generic.List(Of ParameterLink)

    ''' <summary>
    ''' Overloaded: looks up a value either by link type or by one link item.
    ''' </summary>
    Function GetValue(ByVal type As ParameterLinkType) As ParameterValue
    Function GetValue(ByVal item As ParameterLinkItem) As ParameterValue

    Function GetParameters(ByVal selection As ISelectionInfo) As ParameterInfoCollection

    Function GetSchemaSource() As ISchemaSource

End Interface
