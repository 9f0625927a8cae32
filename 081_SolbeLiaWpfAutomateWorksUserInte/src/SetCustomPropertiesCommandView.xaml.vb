' A WPF user control whose presenter is kept in DataContext, which child elements inherit, so the
' XAML binds to it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.SetCustomPropertiesCommandEditor))>
Public Class SetCustomPropertiesCommandEditorView
    Inherits UserControl
    Implements IView

#Region "Properties"

    ''' <summary>
    ''' These attributes keep the property out of the property grid, IntelliSense and
    ''' designer-generated serialization; its value already lives in DataContext.
    ''' </summary>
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

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
