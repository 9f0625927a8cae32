' User-name default-value view that keeps its presenter in the WPF DataContext, so its XAML
' bindings resolve against it. It is tagged with UserNameDefaultValueEditorPresenter and with the
' Light and Dark themes.
Imports SolbeLia.ProfileEditor

''' <summary>
'''     Interaction logic for UserNameDefaultValueView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(UserNameDefaultValueEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class UserNameDefaultValueView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter _
        Implements Interfaces.Application.IView.Presenter
        Get
            Return CType(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            ' Assigning DataContext retargets every binding in the view, and child elements
            ' inherit the new presenter.
            DataContext = value
        End Set
    End Property
End Class
