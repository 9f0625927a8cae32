Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.ProfileEditor.PrintDefinitionEditorPresenter))>
Partial Public Class PrintDefinitionEditorView : Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' When nothing was assigned here, this returns the inherited DataContext, which
            ' must still be an IPresenter or Nothing.
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
