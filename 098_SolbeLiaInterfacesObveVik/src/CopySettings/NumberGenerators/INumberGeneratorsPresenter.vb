' The list of number generators, with a selected generator and commands to add one or delete the
' selected one.
Namespace CopySettings.NumberGenerators
Public Interface INumberGeneratorsPresenter
    Inherits Application.IPresenter
    ReadOnly Property AddNumberGeneratorCommand() As Application.ICommandPresenter
    ReadOnly Property DeleteSelectedGeneratorCommand() As Application.ICommandPresenter
    ReadOnly Property Generators() As IEnumerable(Of INumberGeneratorPresenter)
    Property SelectedGenerator() As INumberGeneratorPresenter
End Interface
End Namespace
