' A WPF user control that pairs its XAML layout with a presenter stored in DataContext, where
' child elements inherit it for binding.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.DeleteConfigurationCommandEditor))>
Public Class DeleteConfigurationCommandEditorView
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
            ' No field backs the property, so any later direct write to DataContext also replaces
            ' the presenter.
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
