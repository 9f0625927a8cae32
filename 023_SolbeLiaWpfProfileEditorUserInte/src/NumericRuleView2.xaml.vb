' Code-behind for the NumericRulePresenter view, marked for Light and Dark themes; it only loads
' its XAML and keeps the presenter in DataContext, where the XAML bindings find it.
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(SolbeLia.ProfileEditor.NumericRulePresenter))>
Partial Public Class NumericRuleView2
    Implements Interfaces.Application.IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#Region "Presenter property"

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set
            Me.DataContext = Value
        End Set
    End Property

#End Region

End Class
