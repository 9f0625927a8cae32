Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(SoveliaConnectorModeEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class SoveliaConnectorModeEditorView
	Implements IView


	''' <summary>
	''' The presenter is held only in DataContext; this property never keeps a separate field.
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
