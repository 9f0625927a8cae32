''' <summary>
''' Declares the presenter contracts of a model-view-presenter layer. A mode presenter lists
''' projects and holds the active one, and each project lists user interfaces and activates one by
''' name. A workbook presenter ties a workbook to its data adapter and runs named command lists. A
''' message service collects reports with a severity, a source and an optional exception or focus
''' target. Only members are declared here, so state and call order belong to the implementers.
''' </summary>
Public Interface IProjectPresenter
    Inherits Application.ICompositePresenter

    ReadOnly Property Name() As String
    ReadOnly Property DefaultUserInterfaceName() As String
    ReadOnly Property AvailableUserInterfaces() As UserInterfacePresenterCollection
    Property ActiveUserInterface() As IUserInterfacePresenter
    Sub ActivateUserInterface(ByVal name As String)
    ReadOnly Property IsInitialized() As Boolean
    Sub Initialize()
    Sub Terminate()
    ''' <summary>
    ''' Takes an Action callback in addition to starting the configurator.
    ''' </summary>
    Sub RunConfigurator(ByVal callback As Action)
    ReadOnly Property Messages As IMessageService

End Interface

Public Interface IWorkbookPresenter
    Inherits Application.ICompositePresenter

    ReadOnly Property Workbook As IWorkbook
    ReadOnly Property DataAdapter As IDataAdapter
    Property FileName As String
    ''' <summary>
    ''' The name passed here has the same form as IRunButtonPresenter.CommandListName.
    ''' </summary>
    Sub Run(commandListName As String)


End Interface

Public Interface ISettingsModePresenter
    Inherits Application.IPresenter

    ReadOnly Property HasChanges As Boolean
    ReadOnly Property OkCommand As Application.ICommandPresenter
    ReadOnly Property ApplyCommand As Application.ICommandPresenter
    ReadOnly Property CancelCommand As Application.ICommandPresenter
End Interface

Public Interface IAutomateModePresenter
    Inherits Application.IPresenter

    ReadOnly Property AvailableProjects As ProjectPresenterCollection
    Property ActiveProject As IProjectPresenter
    Sub ActivateProject(name As String)
End Interface

Public Interface IFocusable
    Property HasFocus As Boolean
End Interface

''' <summary>
''' Declaration order fixes the values: Exception 0, Error 1, Warning 2, Information 3 and
''' SeriousWarning 4, so the values do not rise with seriousness.
''' </summary>
Public Enum Severity
    Exception
    ''' <summary>
    ''' Brackets are required because Error is a Visual Basic keyword.
    ''' </summary>
    [Error]
    Warning
    Information
    SeriousWarning
    ''' <summary>
    ''' Serious is another name for 4, so a Select Case listing both Serious and SeriousWarning has
    ''' the same value twice.
    ''' </summary>
    Serious = SeriousWarning
End Enum

''' <summary>
''' Inheriting IFocusable lets a message itself be the focus target.
''' </summary>
Public Interface IMessagePresenter
    Inherits IFocusable
    ReadOnly Property Severity As Severity
    ReadOnly Property Message As String
    ReadOnly Property Source As String
    ReadOnly Property Exception As Exception
End Interface

Public Interface IMessageService
    Inherits Application.IPresenter

    ReadOnly Property HasMessages As Boolean
    Property IsExpanded As Boolean
    ReadOnly Property Messages As MessagePresenterCollection
    ReadOnly Property ClearCommand As Application.ICommandPresenter
    Property SelectedMessage As IMessagePresenter

    Sub Clear()
    Sub ReportMessage(message As String)
    Sub ReportMessage(message As String, source As String)
    ''' <summary>
    ''' This is the only overload that takes an explicit Severity and an IFocusable.
    ''' </summary>
    Sub ReportMessage(severity As Severity, message As String, source As String, focusable As IFocusable)
    Sub ReportMessage(message As String, source As String, exception As Exception)
    Sub ReportMessage(exception As Exception)
End Interface

Public Interface ITextboxPresenter
    Inherits Application.IPresenter

    Property LinkedTo As String
    Property Value As String

End Interface

Public Interface ICheckboxPresenter
    Inherits Application.IPresenter
    Property LinkedTo As String
    Property TrueValue As Object
    Property FalseValue As Object
    ''' <summary>
    ''' Nullable, so the box can hold True, False or Nothing in addition to the TrueValue and
    ''' FalseValue mapping.
    ''' </summary>
    Property Value As System.Nullable(Of Boolean)
End Interface
