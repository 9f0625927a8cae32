' Pairs this view with its presenter by storing the presenter in DataContext, the source for the
' view's bindings.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for MinIntegerView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.MinIntegerValidationEditorPresenter))>
Public Class MinIntegerView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Nothing clears the local value, so an inherited DataContext may show through
            ' afterwards.
            DataContext = value
        End Set
    End Property

End Class
