Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.ProfileEditor.CopyDocumentDefinitionFileNamingRulesPresenter))>
Partial Public Class FileNamingRulesView : Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            ' A value set here shadows any inherited DataContext for this view and every child
            ' element below it.
            Me.DataContext = value
        End Set
    End Property
End Class
