' Number-sequence default-value view that stores its presenter as the WPF DataContext, which its
' XAML bindings and child elements inherit. It is tagged with
' NumberSequenceDefaultValueEditorPresenter and with the Light and Dark themes.
Imports SolbeLia.ProfileEditor

''' <summary>
'''     Interaction logic for NumberSequenceDefaultValueView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(NumberSequenceDefaultValueEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class NumberSequenceDefaultValueView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter _
        Implements Interfaces.Application.IView.Presenter
        Get
            ' Returns Nothing when DataContext is unset, and throws InvalidCastException if
            ' DataContext holds another type.
            Return CType(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class
