' Keeps the group box section presenter in DataContext so the preview's bindings read their values
' from it.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(GroupBoxSectionPresenter), "Preview")>
Public Class GroupBoxPreview
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Yields Nothing until a presenter has been assigned.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
