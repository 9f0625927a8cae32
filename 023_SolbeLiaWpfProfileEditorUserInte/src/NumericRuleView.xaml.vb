' WPF code-behind for the view of NumericRulePresenter. The presenter is held in DataContext and
' acts as the binding source.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

<Interfaces.Application.Represents(GetType(NumericRulePresenter))>
Partial Public Class NumericRuleView
    Inherits UserControl
    Implements IView

#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is returned through an implicit conversion, which throws if it holds a
            ' non-presenter object.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region


#Region "Public Subroutines"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
