' Code-behind for the VariableRulePresenter view, marked for Light and Dark themes; it only builds
' its XAML and stores the presenter as DataContext so the bindings resolve against it.
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(SolbeLia.ProfileEditor.VariableRulePresenter))>
Partial Public Class VariableRuleView2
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
