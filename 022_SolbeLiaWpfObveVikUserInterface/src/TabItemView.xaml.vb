' Grid-based view for a TabItemPresenter; it has no presenter field and stores the presenter as
' its DataContext.
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(TabItemPresenter))>
Partial Public Class TabItemView : Inherits Grid : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' If never set here, DataContext may be inherited from a parent element.
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
