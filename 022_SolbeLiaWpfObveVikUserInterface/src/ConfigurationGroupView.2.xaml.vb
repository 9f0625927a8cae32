' User control for IConfigurationGroupPresenter whose Presenter property is backed entirely by
' DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.Windows.Controls

''' <summary>
''' Represents a config group view.
''' </summary>
<Represents(GetType(IConfigurationGroupPresenter))>
Partial Public Class ConfigurationGroupView
    Inherits UserControl
    Implements IView

    'Constructor
    Public Sub New()
        ' MyBase.New would run implicitly anyway, and InitializeComponent must follow it so the
        ' base control exists before the XAML content is loaded.
        MyBase.New()
        InitializeComponent()
    End Sub

    'Gets the presenter
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
