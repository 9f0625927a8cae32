Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application


<RepresentsAttribute(GetType(SolbeLia.ObveVik.VariableValueSourceSelctorPresenter))>
<ThemeAttribute("Light")>
<ThemeAttribute("Dark")>
Public Class VariableValueSourceSelctorView
    Inherits UserControl
    Implements IView
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The presenter is kept as DataContext, so the XAML bindings and any child views resolve
    ''' against it.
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
