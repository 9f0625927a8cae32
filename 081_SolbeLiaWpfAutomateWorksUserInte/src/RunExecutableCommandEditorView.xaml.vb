' Code-behind for a WPF user control; its presenter is kept only in DataContext and reached by the
' XAML through binding.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.RunExecutableCommandEditor))>
Public Class RunExecutableCommandEditorView
    Inherits UserControl
    Implements IView

    #Region "Properties"
    
    ''' <summary>
    ''' The property is hidden from the property grid and IntelliSense and is never serialized by
    ''' the designer, so the designer writes no value for it.
    ''' </summary>
    <System.ComponentModel.Browsable(False), 
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), 
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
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
