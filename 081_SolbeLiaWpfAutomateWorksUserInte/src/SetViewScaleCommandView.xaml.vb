' A WPF user control whose code connects its presenter to DataContext, so that bindings in the
' XAML target it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.SetViewScaleCommandEditorPresenter))>
Public Class SetViewScaleCommandEditorView
    Inherits UserControl
    Implements IView

#Region "Properties"

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never),
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' This reads DataContext, which may be inherited from a parent until it is set here; a
            ' value that is not an IPresenter fails the implicit conversion.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
