' WPF user control that the attributes mark as the Light and Dark theme view for
' PrintModeDocumentExportEditorPresenter; it keeps its presenter in DataContext.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(PrintModeDocumentExportEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DocumentExportEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' A DataContext holding a non-presenter object makes DirectCast throw, while an unset
            ' one returns Nothing.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set

    End Property
End Class
