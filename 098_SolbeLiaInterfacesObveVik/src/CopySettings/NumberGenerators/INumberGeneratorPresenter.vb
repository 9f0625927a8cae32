' Settings of one number generator.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.Parameters

Namespace CopySettings.NumberGenerators
Public Interface INumberGeneratorPresenter
    Inherits Application.IPresenter
    Property Name() As String
    ''' <summary>
    ''' Mode, typed by the CAD layer's generator mode, together with the three document kind flags
    ''' and the automatic flag, decides the runs.
    ''' </summary>
    Property Mode() As Cad.NumberGeneratorMode
    Property GenerateAutomatically() As Boolean
    Property GenerateForParts() As Boolean
    Property GenerateForAssemblies() As Boolean
    Property GenerateForDrawings() As Boolean
    ReadOnly Property AvailableParameters() As IEnumerable(Of IParameterPresenter)
    ''' <summary>
    ''' TargetParameter should be one of AvailableParameters.
    ''' </summary>
    Property TargetParameter() As IParameterPresenter
    ''' <summary>
    ''' TestGeneratorCommand pairs with the read-only TestResult, where its outcome is shown.
    ''' </summary>
    ReadOnly Property TestGeneratorCommand() As ICommandPresenter
    ReadOnly Property TestResult() As String
End Interface
End Namespace
