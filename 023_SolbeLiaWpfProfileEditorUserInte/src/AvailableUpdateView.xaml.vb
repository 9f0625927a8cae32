Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(IAvailableUpdatePresenter))> _
Public Class AvailableUpdateView
    Inherits UserControl
    Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext can be inherited from a parent, so a non-presenter yields Nothing
            ' instead of an exception.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
