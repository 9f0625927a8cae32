Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for VariableInputView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.VariableInputEditorPresenter))>
Public Class VariableInputView : Inherits UserControl : Implements IView


    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Throws InvalidCastException when DataContext is not an IPresenter.
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' The inherited DataContext lets the input's bindings reach this presenter.
            DataContext = value
        End Set
    End Property

End Class
