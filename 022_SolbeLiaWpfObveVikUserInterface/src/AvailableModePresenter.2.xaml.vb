' WPF user control paired with IAvailableModePresenter whose Presenter property is simply its
' DataContext, so the XAML bindings resolve against whatever presenter is assigned.
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for AvailableModePresenter.xaml
''' </summary>
<Represents(GetType(IAvailableModePresenter))>
Partial Public Class AvailableModePresenter
    Inherits UserControl
    Implements IView

    'Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    'Gets/sets the presenter
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DirectCast passes Nothing through as Nothing but throws InvalidCastException if
            ' DataContext holds an object that is not an IPresenter.
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
