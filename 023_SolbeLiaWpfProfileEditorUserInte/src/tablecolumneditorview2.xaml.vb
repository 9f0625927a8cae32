Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for TableColumnEditorView2.xaml
''' </summary>
<Represents(GetType(TableColumnEditorPresenter))>
<Theme("Light")> <Theme("Dark")>
Partial Public Class TableColumnEditorView2
    Inherits UserControl
    Implements IView


#Region "Ctors"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is inherited when unset, so a parent's non-presenter context makes
            ' this cast throw.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' Setting DataContext rebinds this control and every child that inherits it.
            DataContext = value
        End Set
    End Property

#End Region

End Class
