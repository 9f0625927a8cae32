' WPF code-behind for the view of InternallySavedComponentRulePresenter. The presenter is stored
' in DataContext so the control's bindings read from it. Get and Set only move the value in and
' out of that property.
Option Explicit On
Option Strict On

Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for InternallySavedComponentRuleView.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(InternallySavedComponentRulePresenter))>
Public Partial Class InternallySavedComponentRuleView
    Inherits UserControl
    Implements IView

#Region "Public Properties"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The explicit CType is required by Option Strict On, and it throws
            ' InvalidCastException if DataContext holds some other object, including an inherited
            ' one.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

#Region "Public constructor and destructor"

    Public Sub New()

        ' Initial
        InitializeComponent()
    End Sub

#End Region
End Class
