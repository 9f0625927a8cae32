' Top-level debug tab whose only child is the debug modes group, built with this tab as parent and
' marked executable.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class DebugTab
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Children.Add(New DebugModesGroup(Me, applicationPresenter))

        Me.CanExecute = True

    End Sub

End Class
