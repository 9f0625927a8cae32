Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for TabsView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.TabsEditorPresenter))>
Public Class TabsView : Inherits UserControl : Implements IView


    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The getter throws InvalidCastException if DataContext was set to something that is
            ' not an IPresenter.
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child elements inherit DataContext, so their bindings resolve against this
            ' presenter.
            DataContext = value
        End Set
    End Property

End Class
