' Variable default-value section view that routes Presenter through the WPF DataContext, so its
' XAML bindings target it. It is tagged with VariableDefaultValueSectionEditorPresenter and with
' the Light and Dark themes.
Imports SolbeLia.ProfileEditor

''' <summary>
'''     Interaction logic for VariableDefaultValueView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(VariableDefaultValueSectionEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class VariableDefaultValueView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter _
        Implements Interfaces.Application.IView.Presenter
        Get
            ' Returns Nothing if DataContext is unset, and throws InvalidCastException if
            ' DataContext holds an object that is not an IPresenter.
            Return CType(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class
