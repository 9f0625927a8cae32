' A WPF user control view whose presenter is stored as its DataContext, so bindings in its markup
' resolve against that presenter.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IAvailableModePresenter))> _
Public Class AvailableModePresenter
    Inherits UserControl
    Implements IView

#Region " Public Methods "

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' A DataContext holding a non-IPresenter object makes this cast throw.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
	End Property

#End Region

End Class
