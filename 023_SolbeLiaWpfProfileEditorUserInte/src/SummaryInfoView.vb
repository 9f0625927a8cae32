Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(SummaryInfoEditorPresenter))>
Partial Public Class SummaryInfoView
    Inherits UserControl
        Implements IView

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    ''' <summary>
    ''' Stored as DataContext so XAML bindings here read the presenter; setting it replaces any
    ''' DataContext inherited from the parent.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
