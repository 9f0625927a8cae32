Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(LoggedInToSoveliaPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class LoggedInToSoveliaView
	Implements IView

	''' <summary>
	''' Reads and writes go straight through DataContext, so setting either one updates both.
	''' </summary>
	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return CType(DataContext, IPresenter)
		End Get
		Set(value As IPresenter)
			DataContext = value
		End Set
	End Property

End Class
