' Code-behind for the user control paired with HttpGetCommandEditorPresenter, where the presenter
' is held only as the control's DataContext.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for HttpGetCommandEditorView2.xaml
''' </summary>
<Represents(GetType(HttpGetCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class HttpGetCommandEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Reading converts DataContext back to IPresenter, so a non-presenter object placed in
    ''' DataContext fails that conversion at run time.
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
