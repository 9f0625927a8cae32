' Exposes its presenter through DataContext, so both the IView property and the XAML bindings
' resolve to it.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for MinLengthView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.MinLengthValidationEditorPresenter))>
Public Class MinLengthView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' With no local value, this returns the DataContext inherited from a parent element.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
