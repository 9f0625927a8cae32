Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DocumentExpressionDefaultValueEditorPresenter))>
Partial Public Class DocumentExpressionDefaultValueView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Assigning Nothing stores a local null value, so bindings lose their source
            ' instead of inheriting the parent's.
            DataContext = value
        End Set
    End Property
End Class
