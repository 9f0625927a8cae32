' Gives the home mode's export, copy and print commands placeholder handlers that only show a "not
' yet implemented" notification through the application presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Common
Imports Microsoft.Practices.Unity

Namespace SolbeLia.ObveVik
Partial Public Class HomeModePresenter
    Inherits ModePresenterBase
    Implements IHomeModePresenter

    ''' <summary>
    ''' Being an Async Sub, the handler cannot be awaited, and an exception from Notify is raised
    ''' outside the caller.
    ''' </summary>
    Public Overridable Async Sub ExportSelected()
        Dim applicationPresenter = _homeMode.Application.Presenter
        Await applicationPresenter.Notifications.Notify("Export mode is not yet implemented.")
    End Sub

    Public Overridable Async Sub CopySelected()
        Dim applicationPresenter = _homeMode.Application.Presenter
        Await applicationPresenter.Notifications.Notify("Copy mode is not yet implemented.")
    End Sub

    Public Overridable Async Sub PrintSelected()
        Dim applicationPresenter = _homeMode.Application.Presenter
        Await applicationPresenter.Notifications.Notify("Print mode is not yet implemented.")
    End Sub

End Class
End Namespace
