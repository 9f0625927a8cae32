Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.ProfileEditor.PrintModeEditorPresenter))>
Partial Public Class PrintModeEditorView : Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The view keeps no presenter reference of its own, so this always reflects
            ' DataContext's current value.
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
