' Date default-value view that stores its presenter as the WPF DataContext, which its XAML
' bindings and child elements inherit. It is tagged with DateDefaultValueEditorPresenter and with
' the Light and Dark themes.
Imports SolbeLia.ProfileEditor

''' <summary>
'''     Interaction logic for DateDefaultValueView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(DateDefaultValueEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class DateDefaultValueView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter _
        Implements Interfaces.Application.IView.Presenter
        Get
            ' Yields Nothing when no DataContext is set, and fails with InvalidCastException if
            ' DataContext holds another type.
            Return CType(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class
