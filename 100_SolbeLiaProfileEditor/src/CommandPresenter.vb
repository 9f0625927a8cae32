' Defines the two start commands of the home mode. Each is enabled at construction, looks up the
' profile editor mode among the application's available modes by its key, and asks the application
' to activate it. The edit command first asks the user for a file.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class CreateNewProfileCommand
  Inherits CommandPresenterBase

#Region "Private: Fields"

  Private _mode As HomeMode

#End Region

#Region "Friend: Constructs"

  Friend Sub New(homeMode As HomeMode)
    MyBase.New(homeMode.Application, "Modes.HomeMode.HomeModeView.CreateNewProfileCommand")
    _mode = homeMode
    Me.CanExecute = True
  End Sub

#End Region

#Region "Public: Properties"

  Public ReadOnly Property HomeMode As HomeMode
    Get
      Return _mode
    End Get
  End Property

#End Region

#Region "Protected: Methods"

  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
    ' FirstOrDefault yields Nothing when no mode with this key is registered, and that Nothing is
    ' passed on to ActivateMode as it is.
    Dim descriptor = (From m In Me._mode.Application.AvailableModes Where m.Key = "SolbeLia.ProfileEditor.ProfileEditorMode" Select m).FirstOrDefault
    _mode.Application.ActivateMode(descriptor)
  End Sub

#End Region

End Class

Public Class EditExistingProfileCommand
  Inherits CommandPresenterBase

#Region "Private: Fields"

  Private _mode As HomeMode

#End Region

#Region "Friend: Constructs"

  Friend Sub New(homeMode As HomeMode)
    MyBase.New(homeMode.Application, "Modes.HomeMode.HomeModeView.EditExistingProfileCommand")
    _mode = homeMode
    Me.CanExecute = True
  End Sub
#End Region

#Region "Public: Properties"

  Public ReadOnly Property HomeMode As HomeMode
    Get
      Return _mode
    End Get
  End Property

#End Region

#Region "Protected: Methods"

  ''' <summary>
  ''' Asks for a profile file and opens it in the profile editor mode; a cancelled dialog opens
  ''' nothing.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
    Dim dialog As New Microsoft.Win32.OpenFileDialog With {.Filter = "Profile (*.xml)|*.xml|All files (*.*)|*.*"}
    If dialog.ShowDialog() <> True Then Return
    Dim descriptor = (From m In Me._mode.Application.AvailableModes Where m.Key = "SolbeLia.ProfileEditor.ProfileEditorMode" Select m).FirstOrDefault
    ' The chosen path travels as a one-element argument array, whereas CreateNewProfileCommand
    ' activates the same mode with no arguments.
    _mode.Application.ActivateMode(descriptor, New Object() {dialog.FileName})
  End Sub

#End Region

End Class
