' View for HttpGetFileCommandEditorPresenter that loads its markup and keeps the presenter in
' DataContext, with Light and Dark theme tags.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for HttpGetFileCommandEditorView2.xaml
''' </summary>
<Represents(GetType(HttpGetFileCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class HttpGetFileCommandEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)

            ' Setting DataContext lets every bound element in the markup inherit the presenter and
            ' refresh its bindings against it.
            Me.DataContext = value

        End Set
    End Property

End Class
