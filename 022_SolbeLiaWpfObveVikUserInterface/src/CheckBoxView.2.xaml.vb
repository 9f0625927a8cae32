' User control for ICheckBoxPresenter that keeps no state of its own: Presenter reads and writes
' DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.Windows.Controls

''' <summary>
''' Represents the view
''' </summary>
<Represents(GetType(ICheckBoxPresenter))>
Public Partial Class CheckBoxView
    Inherits UserControl
    Implements IView

    'Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    'Gets/sets the presenter
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' Replacing DataContext makes the control's DataContext-based bindings re-evaluate
            ' against the new presenter.
            DataContext = value
        End Set
    End Property
End Class
