' Puts the tabs section presenter into DataContext, which makes it the source of the preview's
' bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(TabsSectionPresenter), "Preview")>
Public Class TabsPreview
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' Assigning a new presenter immediately retargets the existing bindings to it.
            DataContext = value
        End Set
    End Property
End Class
