Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SetupModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class SetupModeView2
    Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The presenter lives only in the DataContext, which the XAML bindings read from.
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
