' User control for UploadFileCommandEditorPresenter, tagged for Light and Dark themes, that loads
' its markup and treats DataContext as its presenter.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for UploadFileCommandEditorView2.xaml
''' </summary>
<Represents(GetType(UploadFileCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class UploadFileCommandEditorView2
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

            ' Replacing DataContext rebinds the markup to the new presenter at once.
            Me.DataContext = value

        End Set
    End Property

End Class
