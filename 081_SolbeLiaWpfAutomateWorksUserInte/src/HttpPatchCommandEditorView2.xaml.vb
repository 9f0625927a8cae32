' Code-behind for the HTTP PATCH editor control that represents HttpPatchCommandEditorPresenter;
' it loads its XAML and exposes DataContext as its presenter.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for HttpPatchCommandEditorView2.xaml
''' </summary>
<Represents(GetType(HttpPatchCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class HttpPatchCommandEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' There is no separate field, because both get and set go straight through DataContext, so the
    ''' property and the binding source always agree.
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
