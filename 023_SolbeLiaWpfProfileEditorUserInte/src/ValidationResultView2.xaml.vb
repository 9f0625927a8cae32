' Validation-result view that stores its presenter as the WPF DataContext, which its XAML bindings
' use. It is tagged with ValidationResultPresenter and with the Light and Dark themes.
Imports SolbeLia.ProfileEditor

''' <summary>
'''     Interaction logic for ValidationResultView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(ValidationResultPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class ValidationResultView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter _
        Implements Interfaces.Application.IView.Presenter
        Get
            ' Yields Nothing when no DataContext is set, and throws InvalidCastException if
            ' DataContext holds something other than an IPresenter.
            Return CType(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class
