' View for HttpPutCommandEditorPresenter, themed Light and Dark, whose presenter lives in
' DataContext so that the markup binds to it.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for HttpPutCommandEditorView2.xaml
''' </summary>
<Represents(GetType(HttpPutCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class HttpPutCommandEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns whatever DataContext holds, which includes a value inherited from a parent
            ' element when none was set on this control.
            Return Me.DataContext
        End Get
        Set(value As IPresenter)

            Me.DataContext = value

        End Set
    End Property

End Class
