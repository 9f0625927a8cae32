' View that the Represents attribute registers for GenerateProfilePage. Assigning Presenter sets
' DataContext, and reading it casts DataContext back, so the XAML bindings and this property share
' one object.
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for GenerateProfileView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(GenerateProfilePage))>
Partial Public Class GenerateProfileView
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
