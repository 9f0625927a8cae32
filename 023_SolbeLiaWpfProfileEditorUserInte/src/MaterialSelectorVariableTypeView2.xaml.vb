Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for MaterialSelectorVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(MaterialSelectorVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class MaterialSelectorVariableTypeView2
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' The presenter is held only in DataContext, which child elements inherit.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            ' Assigning a new presenter replaces the DataContext, so existing bindings
            ' re-resolve against it.
            DataContext = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
