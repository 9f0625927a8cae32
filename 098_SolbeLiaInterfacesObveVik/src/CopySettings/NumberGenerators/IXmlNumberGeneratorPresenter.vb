' A number generator kept in an XML file, with browse, new, save and save-as commands for the
' file.
Namespace CopySettings.NumberGenerators
Public Interface IXmlNumberGeneratorPresenter
    Inherits Application.IPresenter
    ''' <summary>
    ''' FileName names the file that the save command writes, and save-as chooses another file.
    ''' </summary>
    Property FileName() As String
    ReadOnly Property BrowseForGeneratorCommand() As Application.ICommandPresenter
    ReadOnly Property CreateNewGeneratorCommand() As Application.ICommandPresenter
    ReadOnly Property SaveGeneratorCommand() As Application.ICommandPresenter
    ReadOnly Property SaveGeneratorAsCommand() As Application.ICommandPresenter
    ''' <summary>
    ''' Counters is read-only, so the user edits it through the add and delete-selected commands,
    ''' which act on SelectedCounter.
    ''' </summary>
    ReadOnly Property Counters() As IEnumerable(Of ICounterPresenter)
    ReadOnly Property AddCounterCommand() As Application.ICommandPresenter
    ReadOnly Property DeleteSelectedCounterCommand() As Application.ICommandPresenter
    Property SelectedCounter() As ICounterPresenter
End Interface
End Namespace
