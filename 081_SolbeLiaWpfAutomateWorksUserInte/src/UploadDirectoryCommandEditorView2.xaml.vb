' Code-behind pairing this control with UploadDirectoryCommandEditorPresenter; it loads its XAML
' and keeps the presenter in DataContext, where the markup's bindings find it.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for UploadDirectoryCommandEditorView2.xaml
''' </summary>
<Represents(GetType(UploadDirectoryCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class UploadDirectoryCommandEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The getter and the setter share DataContext as their only state.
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
