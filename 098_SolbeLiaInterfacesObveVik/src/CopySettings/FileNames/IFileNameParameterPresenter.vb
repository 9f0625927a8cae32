' A name definition element whose text comes from a parameter chosen from AvailableParameters.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.Parameters

Namespace CopySettings.FileNames
Public Interface IFileNameParameterPresenter
    Inherits IDefinitionElementPresenter
    Property SelectedParameter() As IParameterPresenter
    ReadOnly Property AvailableParameters() As IEnumerable(Of IParameterPresenter)
    ''' <summary>
    ''' Flag for using the parent document's value when the parameter is empty.
    ''' </summary>
    Property UseParentValueWhenEmpty() As Boolean
End Interface
End Namespace
