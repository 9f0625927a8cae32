' User control for IListPresenter whose Presenter property reads and writes DataContext, so the
' XAML binds directly to the list presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.Windows.Controls

''' <summary>
''' Represents the listinput view.
''' </summary>
<Represents(GetType(IListPresenter))>
Public Partial Class ListInputView
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' Assigning Nothing stores a local null value, which stops DataContext inheriting from
            ' the parent.
            DataContext = value
        End Set
    End Property
End Class
