' Code-behind for the WPF user control that edits an HTTP DELETE command, tagged as the view for
' HttpDeleteCommandEditorPresenter in the Light and Dark themes.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for HttpDeleteCommandEditorView2.xaml
''' </summary>
<Represents(GetType(HttpDeleteCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class HttpDeleteCommandEditorView2
    Inherits UserControl
    Implements IView

    ''' <summary>
    ''' Loads the paired XAML markup, which must happen before anything touches the control's named
    ''' elements or bindings.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)

            Me.DataContext = value

        End Set
    End Property

End Class
