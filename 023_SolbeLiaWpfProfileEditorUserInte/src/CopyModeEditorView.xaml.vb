Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.ProfileEditor.CopyModeEditorPresenter))>
Partial Public Class CopyModeEditorView : Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is typed Object, so any non-presenter value set on it elsewhere
            ' would fail the conversion to IPresenter here.
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
