Imports SolbeLia.Interfaces.Application
Imports SolbeLia.AutomateWorks.UploadFileCommandEditorPresenter
<Represents(GetType(SolbeLia.AutomateWorks.UploadFileCommandEditorPresenter))>
Public Class UploadFileCommandEditorView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is inherited from parent elements, so an unassigned view returns its
            ' ancestor's value.
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Every binding in this view follows it.
            DataContext = value
        End Set
    End Property

End Class
