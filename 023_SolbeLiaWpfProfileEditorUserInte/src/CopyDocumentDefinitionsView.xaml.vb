' Code-behind for a WPF view marked as representing a presenter type, which keeps that presenter
' as its DataContext so the XAML bindings resolve against it.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for CopyDocumentDefinitionsView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.CopyDocumentDefinitionsEditorPresenter))>
Partial Public Class CopyDocumentDefinitionsView : Implements IView
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The presenter has no field of its own, so setting DataContext elsewhere also replaces it.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
