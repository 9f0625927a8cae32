' A user control that keeps its presenter only as DataContext; the XAML supplies the layout and
' binds to that presenter.
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<Represents(GetType(SolbeLia.AutomateWorks.ZoomToFitCommandEditor))>
Public Class ZoomToFitCommandEditorView
    Inherits UserControl
    Implements IView

#Region "Properties"

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never),
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Call order matters: InitializeComponent loads the XAML, so only setup added below it can
    ''' reach elements the markup declares.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
