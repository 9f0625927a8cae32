' Code-behind for a WPF view that keeps its presenter in DataContext, so the XAML bindings resolve
' against it. It is tagged with ClassificationDefaultValueSectionEditorPresenter and with the
' Light and Dark themes.
Imports SolbeLia.ProfileEditor

''' <summary>
'''     Interaction logic for ClassificationVariableDefaultValueView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(ClassificationDefaultValueSectionEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class ClassificationVariableDefaultValueView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter _
        Implements Interfaces.Application.IView.Presenter
        Get
            ' Returns Nothing while DataContext is unset, and throws InvalidCastException if
            ' DataContext holds an object that is not an IPresenter.
            Return CType(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class
