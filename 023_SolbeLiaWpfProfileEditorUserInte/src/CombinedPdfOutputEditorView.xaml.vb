' A WPF view tied by its attribute to CombinedPdfOutputEditorPresenter. The presenter it holds
' becomes its DataContext, so every XAML binding resolves against that presenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.CombinedPdfOutputEditorPresenter))> _
Partial Public Class CombinedPdfOutputEditorView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    ''' <summary>
    ''' The value is stored only in DataContext, so code that sets DataContext directly also
    ''' replaces the presenter.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

End Class
