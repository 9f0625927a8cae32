''' <summary>
''' Interaction logic for SelectDrawingsView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(SolbeLia.ObveVik.SelectDrawingsPage))>
Partial Public Class SelectDrawingsView
	Implements Interfaces.Application.IView

	Public Sub New()
        Me.InitializeComponent()
	End Sub

	''' <summary>
	''' Stores the presenter as DataContext, so the SelectDrawingsPage bindings in the XAML resolve
	''' against the object this property returns.
	''' </summary>
	Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
            ' Yields Nothing until a presenter is assigned.
            Return CType(Me.DataContext, Interfaces.Application.IPresenter)
		End Get
		Set(ByVal value As Interfaces.Application.IPresenter)
            Me.DataContext = value
		End Set
    End Property

End Class
