Imports SolbeLia.Interfaces.Application


<RepresentsAttribute(GetType(SolbeLia.ObveVik.ExpressionGroupPresenter))>
<ThemeAttribute("Light")>
<ThemeAttribute("Dark")>
Partial Public Class ExpressionGroupView2
    Implements IView
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The presenter is stored as DataContext, so XAML bindings resolve against it and nested views
    ''' inherit it.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
