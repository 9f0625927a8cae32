' User control for SetViewPositionCommandEditorPresenter that loads its XAML and stores its
' presenter as DataContext.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for SetViewPositionCommandEditorView2.xaml
''' </summary>
<Represents(GetType(SetViewPositionCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class SetViewPositionCommandEditorView2
    Inherits UserControl
    Implements IView

    ''' <summary>
    ''' The constructor sets no presenter, so the bindings depend on Presenter being assigned later
    ''' or on a DataContext inherited from a parent.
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
