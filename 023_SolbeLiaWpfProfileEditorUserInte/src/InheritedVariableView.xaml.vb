' WPF code-behind for the view of InheritedClassificationVariablePresenter. The presenter is
' stored in DataContext so the control's bindings read from it.
Option Explicit On
Option Strict On

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

<Interfaces.Application.Represents(GetType(InheritedClassificationVariablePresenter))>
Partial Public Class InheritedVariableView
    Inherits UserControl
    Implements IView

#Region "Public Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Under Option Strict On the cast must be explicit, and it throws InvalidCastException
            ' if DataContext holds a non-presenter object.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

#Region "Public Constructors"

    Public Sub New()

        ' Initial
        InitializeComponent()
    End Sub
#End Region

End Class
