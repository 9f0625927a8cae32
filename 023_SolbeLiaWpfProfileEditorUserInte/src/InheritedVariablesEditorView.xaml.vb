' WPF code-behind for the view of InheritedVariablesPresenter. The presenter is stored in
' DataContext so the control's bindings read from it.
Option Explicit On
Option Strict On

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

<Interfaces.Application.Represents(GetType(InheritedVariablesPresenter))>
Partial Public Class InheritedVariablesEditorView
    Inherits UserControl
    Implements IView

#Region "Public Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' Assigning Nothing clears the local value, and DataContext then falls back to the
            ' value inherited from the parent.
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
