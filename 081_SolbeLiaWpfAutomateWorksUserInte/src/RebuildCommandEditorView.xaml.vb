' A WPF user control whose presenter is read from and written to DataContext, with no other state
' or behaviour.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.RebuildCommandEditor))>
Public Class RebuildCommandEditorView
    Inherits UserControl
    Implements IView

#Region "Properties"

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never),
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' If DataContext is Nothing the getter returns Nothing; any value that is not an
            ' IPresenter fails the implicit conversion at run time.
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
