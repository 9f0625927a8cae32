' Code-behind for a WPF user control that keeps no state of its own; its presenter is whatever
' DataContext holds.
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<Represents(GetType(SolbeLia.AutomateWorks.ConfigurationCommandEditor))>
Public Class ConfigurationCommandEditorView
    Inherits UserControl
    Implements IView

#Region "Properties"

    ''' <summary>
    ''' These attributes hide the property from the property grid and IntelliSense, and stop the
    ''' designer from serializing it into markup.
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
