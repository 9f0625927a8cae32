''' <summary> 
''' Interaction logic for StringValueEditorView.xaml
''' </summary>
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ProfileEditor.ProfileSectionPropertyStringEditorPresenter))>
<SolbeLia.Interfaces.Application.Theme("Light")>
<SolbeLia.Interfaces.Application.Theme("Dark")>
Partial Public Class StringValueEditorView2
    Implements SolbeLia.Interfaces.Application.IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The presenter is stored only as the DataContext, so setting either one changes both. Reading
    ''' it back converts the DataContext to IPresenter.
    ''' </summary>
    Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements SolbeLia.Interfaces.Application.IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set
            Me.DataContext = Value
        End Set
    End Property

End Class
