Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for LabelVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(LabelVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class LabelVariableTypeView2
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' Bindings on both checkboxes resolve against the presenter through DataContext.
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
    ''' InitializeComponent creates ConstantValueCheckbox and HyperlinkCheckbox; neither may be
    ''' touched before it runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
