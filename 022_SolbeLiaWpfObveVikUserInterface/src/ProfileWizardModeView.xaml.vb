' View for ProfileWizardModePresenter, tied to it by the Represents attribute. The Presenter
' property just reads and writes DataContext, so setting it rebinds every XAML binding in the view
' to the new presenter.
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for ProfileWizardModeView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(ProfileWizardModePresenter))>
Partial Public Class ProfileWizardModeView
    Implements Interfaces.Application.IView

    Public Sub New()

        ' This call is required by the designer.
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
