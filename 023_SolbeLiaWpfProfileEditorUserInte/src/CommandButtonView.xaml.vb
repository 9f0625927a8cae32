Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for CommandButtonView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.CommandButtonEditorPresenter))>
Public Class CommandButtonView : Inherits UserControl : Implements IView


    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Throws InvalidCastException if DataContext holds a non-IPresenter value.
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child bindings resolve against the presenter through the inherited DataContext.
            DataContext = value
        End Set
    End Property

End Class
