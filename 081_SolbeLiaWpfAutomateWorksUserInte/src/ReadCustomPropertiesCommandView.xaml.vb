' A user control whose only logic routes the IView presenter into DataContext, making it the
' source for the XAML's bindings.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.ReadCustomPropertiesCommandEditor))>
Public Class ReadCustomPropertiesCommandEditorView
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
    ''' Presenter is not assigned here, so until a caller sets it the getter sees Nothing or a
    ''' DataContext inherited from a parent.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
