Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for ImageVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(ImageVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class ImageVariableTypeView2
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' The presenter is kept only in DataContext, so bindings in this panel resolve against it.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' Before a presenter is set, DataContext is inherited from the parent element, not
            ' Nothing.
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
