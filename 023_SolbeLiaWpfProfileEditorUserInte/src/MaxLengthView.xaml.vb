' Keeps its presenter as DataContext, so property reads and WPF bindings both go through that one
' value.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for MaxLengthView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.MaxLengthValidationEditorPresenter))>
Public Class MaxLengthView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' If DataContext holds something other than an IPresenter, the conversion on return
            ' throws.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
