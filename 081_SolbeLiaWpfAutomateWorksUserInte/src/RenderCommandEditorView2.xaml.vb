' Code-behind for the user control that represents RenderCommandEditor; it loads its markup and
' routes the IView presenter through DataContext.
Imports System.Windows
Imports System.Windows.Controls


Imports Microsoft.Win32

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for RenderCommandEditorView2.xaml
''' </summary>
<Represents(GetType(RenderCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class RenderCommandEditorView2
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

            ' A presenter set here becomes the binding source for the whole subtree below this
            ' control.
            Me.DataContext = value

        End Set
    End Property

End Class
