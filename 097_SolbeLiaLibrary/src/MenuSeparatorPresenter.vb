''' <summary>
''' A presenter that represents a separator between menu items.
''' </summary>
Public Class MenuSeparatorPresenter
    Inherits MenuItemPresenterBase

    ' constructors
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer)

        ' Only this constructor exists, so a separator never has a position, localization path
        ' or help topic.
        MyBase.New(serviceContainer)

    End Sub

End Class
