Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ValidationResultView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ValidationResultPresenter))>
Public Class ValidationResultView : Inherits UserControl : Implements IView

    ''' <summary>
    ''' Creates a new instance of the 'SolbeLia.Wpf.ProfileEditor.UserInterface.ValidationResultView' class
    ''' </summary>
    Public Sub New()
        ' InitializeComponent builds the XAML tree. Named elements are not available before this
        ' call.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns Nothing if unset, and throws InvalidCastException if DataContext is not an
            ' IPresenter.
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            ' Result bindings inside the view resolve through this inherited DataContext.
            Me.DataContext = value
        End Set
    End Property

End Class
