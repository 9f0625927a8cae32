Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.ProfileEditor.CopyDocumentDefinitionFileNamesEditorPresenter))>
Partial Public Class CopyDocumentDefinitionFileNamesView : Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The presenter lives in DataContext, so the bindings declared in this view's XAML resolve
    ''' against its properties.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
