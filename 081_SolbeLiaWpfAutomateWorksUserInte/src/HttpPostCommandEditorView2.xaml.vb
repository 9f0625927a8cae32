' Code-behind pairing this control with HttpPostCommandEditorPresenter; beyond loading markup and
' storing the presenter, the class holds no logic of its own.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for HttpPostCommandEditorView2.xaml
''' </summary>
<Represents(GetType(HttpPostCommandEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class HttpPostCommandEditorView2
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

            ' Assigning Nothing clears the local DataContext, which leaves the markup's bindings
            ' without a source.
            Me.DataContext = value

        End Set
    End Property

End Class
