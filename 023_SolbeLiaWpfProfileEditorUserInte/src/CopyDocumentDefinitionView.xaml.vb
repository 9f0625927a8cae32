Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for CopyDocumentDefinitionView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.CopyDocumentDefinitionEditorPresenter))>
Partial Public Class CopyDocumentDefinitionView : Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Setting this replaces DataContext, so every binding in the view re-evaluates against the
    ''' new presenter; Nothing leaves them sourceless.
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
