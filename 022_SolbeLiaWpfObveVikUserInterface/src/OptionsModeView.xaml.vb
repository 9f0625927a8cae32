' View for OptionsModePresenter, tied to it by the Represents attribute. The presenter is kept in
' DataContext, so the XAML bindings resolve against the object this property returns.
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for OptionsModeView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(SolbeLia.ObveVik.OptionsModePresenter))>
Partial Public Class OptionsModeView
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
