Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for TextInputVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(TextInputVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class TextInputVariableTypeView2
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' Exposing the presenter through DataContext is what connects this view's bindings to it.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' MultilineCheckbox1 is only created by InitializeComponent, so code touching it must
    ''' follow this call.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
