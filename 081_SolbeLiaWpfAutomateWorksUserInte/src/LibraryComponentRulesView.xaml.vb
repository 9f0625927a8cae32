Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.LibraryComponentRules

''' <summary>
''' Interaction logic for LibraryComponentRulesView.xaml for the *Set Copy* Conditions View.
''' </summary>
<Represents(GetType(ILibraryComponentRulesPresenter))>
Partial Public Class LibraryComponentRulesPresenter
Implements IView

''' <summary>
''' DataContext holds the presenter so bindings can reach it. Before it is set, the getter
''' returns the parent's inherited DataContext.
''' </summary>
Public Property Presenter As IPresenter Implements IView.Presenter
    Get
        Return DataContext
    End Get
    Set(value As IPresenter)
        DataContext = value
    End Set
End Property
End Class
