Imports SolbeLia.Interfaces.Application

''' <summary>
''' MenuSeparatorPresenter Class
''' </summary>
Public Class MenuSeparatorPresenter
    Inherits MenuItemPresenterBase

End Class
