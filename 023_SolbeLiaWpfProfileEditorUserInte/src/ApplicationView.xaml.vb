Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

''' <summary>
''' The main window's view: the ribbon with the application's menus, command tabs and recent files,
''' and below it the view of the active mode.
''' </summary>
<Represents(GetType(ApplicationPresenter))>
Public Class ApplicationView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
