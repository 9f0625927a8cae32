Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.ProfileEditor.ExportModeEditorPresenter))>
Partial Public Class ExportModeEditorView : Implements IView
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
            ' Bindings in this view re-evaluate against the new presenter as soon as
            ' DataContext changes, with no refresh call needed.
            Me.DataContext = value
        End Set
    End Property
End Class
