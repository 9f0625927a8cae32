Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for TabView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.TabEditorPresenter))>
Public Class TabView : Inherits UserControl : Implements IView


    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' A DataContext that is not an IPresenter makes this getter throw
            ' InvalidCastException.
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' DataContext is inherited, so bindings inside the tab resolve against the presenter.
            DataContext = value
        End Set
    End Property

End Class
