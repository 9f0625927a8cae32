' Defines NoneMode, a Mode whose resources hold empty Errors and Documents collections, whose
' controller is a NoneModeController, and whose user interface is the home screen. The controller
' offers commands for switching to the other modes, with the switch to this mode itself disabled.
' On Initialize it builds those commands, then turns off the selection provider and
' active-document events, and only then marks itself initialized.
Imports System.Windows
Imports SolbeLia.Interfaces
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Cad

' SDK_SKIP_CONTENT_START

<ModeAttribute> _
Public Class NoneMode
  Inherits Mode

  ''' <summary>
  ''' A new dictionary is built on each call, and the container argument is not read.
  ''' </summary>
  Public Overrides Function CreateResources(ByVal container As ResourceContainer) As ResourceDictionary
    Dim l_dictionary As New ResourceDictionary
    Dim l_errors As New ResourceErrorCollection
    l_dictionary.Add("Errors", l_errors)
    Dim l_documentCollection As New DocumentCollection
    l_dictionary.Add("Documents", l_documentCollection)
    Return l_dictionary
  End Function

  Public Overrides Function CreateController(ByVal container As ResourceContainer) As Controllers.ResourceController
    ' The mode's full type name is passed as the controller's mode id.
    Dim l_controller As New NoneModeController(container, Me.GetType.FullName)
    Return l_controller
  End Function

  Public Overrides Function CreateUserInterface(ByVal container As ResourceContainer) As UIElement
    Return New ObveVikHomeScreen
  End Function

End Class

Public Class NoneModeController
  Inherits ResourceController

  Public Sub New(ByVal resources As ResourceContainer, ByVal modeId As String)
    MyBase.New(resources, modeId)
  End Sub

  ''' <summary>
  ''' Four of the five commands are enabled; NoneModeCommand is disabled, so this mode cannot be
  ''' selected again from within itself.
  ''' </summary>
  Protected Overrides Sub InitializeCommands()
    MyBase.InitializeCommands()

    Dim l_modeSetupCommand As New PropertiesModeCommand(Me)
    Dim l_modeSetupTableCommand As New PropertiesInTableModeCommand(Me)
    Dim l_modePrintCommand As New PrintModeCommand(Me)
    Dim l_modeCopyCommand As New CopyModeCommand(Me)
    Dim l_modeNoneCommand As New NoneModeCommand(Me)
    l_modeSetupCommand.CanExecute = True
    l_modeSetupTableCommand.CanExecute = True
    l_modePrintCommand.CanExecute = True
    l_modeCopyCommand.CanExecute = True
    l_modeNoneCommand.CanExecute = False
    Me.ModeChangeCommands.Add(l_modeSetupCommand)
    Me.ModeChangeCommands.Add(l_modeSetupTableCommand)
    Me.ModeChangeCommands.Add(l_modePrintCommand)
    Me.ModeChangeCommands.Add(l_modeCopyCommand)
    Me.ModeChangeCommands.Add(l_modeNoneCommand)

  End Sub

  Protected Overrides Sub Initialize()

    InitializeCommands()

    'Set selection provider to disabled.
    Dim l_selectionProvider As ISelectionProvider = CType(Me.ResourceContainer.Resources("SelectionProvider"), ISelectionProvider)
    ' This relies on the container holding a "SelectionProvider" entry of type ISelectionProvider;
    ' if it is absent or of another type, Initialize fails here.
    l_selectionProvider.IsEnabled = False

    Dim l_service As IActiveDocumentService = DirectCast(Me.ResourceContainer.Resources("ActiveDocumentService"), IActiveDocumentService)
    l_service.RaiseEvents = False

    ' This is set last, so the controller reports itself initialized only after its commands and
    ' services are configured.
    Me.IsInitialized = True
  End Sub

  ''' <summary>
  ''' Nothing is added to the base termination, so the selection provider and document events
  ''' switched off in Initialize are not restored here.
  ''' </summary>
  Public Overrides Sub Terminate()
    MyBase.Terminate()
  End Sub
End Class

' SDK_SKIP_CONTENT_END
