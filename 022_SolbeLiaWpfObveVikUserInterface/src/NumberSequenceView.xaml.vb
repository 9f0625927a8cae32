Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
<RepresentsAttribute(GetType(NumberSequencePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class NumberSequenceView2
	Inherits UserControl
    Implements IView

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' The presenter lives only in DataContext. The nested ProfileUserInterfaceView2 inherits it,
    ''' so both bind to the same presenter.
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
