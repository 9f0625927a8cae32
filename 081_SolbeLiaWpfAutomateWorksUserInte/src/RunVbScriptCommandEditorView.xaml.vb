' A user control holding no fields; the presenter assigned through IView is stored as DataContext,
' the binding source for its XAML.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.RunVbScriptCommandEditor))>
Public Class RunVbScriptCommandEditorView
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
            ' Because the presenter shares storage with DataContext, code that sets DataContext
            ' directly changes what Presenter returns.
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
