' View for UseExistingModelsPage, tied to it by the Represents attribute. The presenter lives in
' DataContext, and reading Presenter casts DataContext back, so it yields Nothing before
' assignment.
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for UseExistingModelsView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(UseExistingModelsPage))>
Partial Public Class UseExistingModelsView
    Implements Interfaces.Application.IView

	Public Sub New()
        Me.InitializeComponent()
	End Sub

	Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
            Return CType(Me.DataContext, Interfaces.Application.IPresenter)
		End Get
		Set(ByVal value As Interfaces.Application.IPresenter)
            Me.DataContext = value
		End Set
    End Property

End Class
