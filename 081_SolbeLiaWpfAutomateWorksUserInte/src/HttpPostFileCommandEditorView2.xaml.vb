' User control for HttpPostFileCommandEditorPresenter that loads its XAML and uses DataContext as
' the only store for its presenter.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for HttpPostFileCommandEditorView2.xaml
''' </summary>
<Represents(GetType(HttpPostFileCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class HttpPostFileCommandEditorView2
    Inherits UserControl
    Implements IView

    ''' <summary>
    ''' InitializeComponent must run first, because the generated partial class builds the visual
    ''' tree from the XAML here.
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
