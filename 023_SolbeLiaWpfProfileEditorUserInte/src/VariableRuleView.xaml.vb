' WPF code-behind for the view of VariableRulePresenter. The presenter is stored in DataContext so
' the control's bindings read from it.
Option Explicit On
Option Strict On

Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(VariableRulePresenter))>
Partial Public Class VariableRuleView
    Inherits UserControl
    Implements IView

#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Option Strict On requires this explicit cast, and it throws InvalidCastException if
            ' DataContext holds some other object.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

#Region "Public Subroutines"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

End Class
