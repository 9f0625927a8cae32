Imports SolbeLia.Interfaces.Application

''' <summary>
''' Set the properties below before calling Read, since Read takes no such options itself.
''' </summary>
Public Interface IDocumentReferenceIterator
    ''' <summary>
    ''' Maps variables from data source to the destination
    ''' </summary>
    ''' <param name="input">Dictionary where variable names are keys</param>
    ''' <returns>Returns the data for the template</returns>
    Delegate Function VariableMapper(ByVal input As IDictionary(Of String, Object)) As IDictionary(Of String, Object)


    ''' <summary>
    ''' variableMapper converts each component's variables for the template. The token lets a
    ''' caller stop the read early.
    ''' </summary>
    Function Read(ByVal cancellationToken As Threading.CancellationToken, ByVal logger As ILogger, ByVal featureNames As IEnumerable(Of String), ByVal variableMapper As VariableMapper, ByVal partConfigurationGrouping As PartConfigurationGrouping, ByVal ignoreComponentDisplayStateSettings As Boolean, ByVal topLevelOnly As Boolean) As ReferenceIteratorResult

    ''' <summary>
    ''' Defines if mass properties data should be available when components are read.
    ''' </summary>
    ''' <remarks></remarks>
    Property ReadMassProperties As Boolean

    ''' <summary>
    ''' Defines if all sheet metal body cut list items should be read.
    ''' </summary>
    Property ReadSheetMetalBodyCutListItems As Boolean

    ''' <summary>
    ''' Defines the resolve type of lightweight and non-lightweight components.
    ''' </summary>
    Property ResolveComponents As ResolveComponentType
End Interface
