Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for UserInterfaceView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.UserInterfaceEditorPresenter))>
Public Class UserInterfaceView : Inherits UserControl : Implements IView

    ''' <summary>
    ''' Creates a new instance of the 'SolbeLia.Wpf.ProfileEditor.UserInterface.UserInterfaceView' class
    ''' </summary>
    Public Sub New()
        ' InitializeComponent loads the XAML markup. Named elements stay Nothing until it has run.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Throws InvalidCastException when DataContext holds anything other than an
            ' IPresenter.
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            ' Child bindings pick up the presenter through the inherited DataContext.
            Me.DataContext = value
        End Set
    End Property

End Class
