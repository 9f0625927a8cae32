Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.ObveVikExportCommandEditor))>
Partial Public Class ObveVikExportCommandEditorView 
    Implements SolbeLia.Interfaces.Application.IView
   Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' Gives Nothing when unset; a non-presenter DataContext throws InvalidCastException.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' Child elements inherit this as their DataContext for binding.
            DataContext = value
        End Set
    End Property
 End Class
