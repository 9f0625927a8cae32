''' <summary>
''' Interaction logic for PreviewView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(SolbeLia.ObveVik.PreviewPage))>
Partial Public Class PreviewView
	Implements Interfaces.Application.IView

	Public Sub New()
        Me.InitializeComponent()
	End Sub

	''' <summary>
	''' Stores the presenter as DataContext, so the PreviewPage bindings in the XAML resolve against
	''' the object this property returns.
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
