Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for SelectorVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(SelectorVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class SelectorVariableTypeView2
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' The presenter is stored only as DataContext; assigning Nothing blocks the parent's
    ''' inherited context rather than restoring it.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
