' A user control whose XAML markup defines the editor, while the code only stores its presenter in
' DataContext for binding.
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<Represents(GetType(SolbeLia.AutomateWorks.RenameFeatureCommandEditor))>
Public Class RenameFeatureCommandEditorView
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
    ''' InitializeComponent must run first, because any named elements declared in the XAML stay
    ''' Nothing until it has loaded the markup.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
