' Code-behind for the view paired with SetLayerVisibilityCommandEditorPresenter, offered in Light
' and Dark themes, which holds its presenter as DataContext for the markup's bindings.
Imports System.Windows

Imports System.Windows.Controls


Imports Microsoft.Win32

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for SetLayerVisibilityCommandEditorView2.xaml
''' </summary>
<Represents(GetType(SetLayerVisibilityCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class SetLayerVisibilityCommandEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Acts as a thin wrapper: the getter converts DataContext to IPresenter and the setter writes
    ''' the value unchanged.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)

            Me.DataContext = value

        End Set
    End Property

End Class
