' A debug menu group with one item that activates the profile editor mode directly, found by its
' key among the available modes.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class DebugModesGroup
  Inherits ApplicationMenuItem

  Public Sub New(ByVal parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)
    Dim mode = (From m In applicationPresenter.Application.AvailableModes
                Where m.Key = "SolbeLia.ProfileEditor.ProfileEditorMode" Select m).FirstOrDefault
    ' The cast gives Nothing the Object() type, so no activation arguments are passed.
    Me.Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, mode, CType(Nothing, Object())))
    MyBase.CanExecute = True
  End Sub

End Class
