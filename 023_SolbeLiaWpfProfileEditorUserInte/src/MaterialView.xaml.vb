' WPF control whose presenter is stored as its DataContext, so the assigned presenter becomes the
' binding source for its controls.
Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(MaterialEditorPresenter))> _
Public Class MaterialView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' DirectCast returns Nothing when DataContext is empty, but throws
            ' InvalidCastException if it holds a non-IPresenter object.
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
