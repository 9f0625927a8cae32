Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.ProfileEditor.ExportDefinitionEditorPresenter))>
Partial Public Class ExportDefinitionEditorView : Implements IView
    ''' <summary>
    ''' Named controls from the XAML stay Nothing until InitializeComponent has run, so other
    ''' setup must follow it.
    ''' </summary>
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
            Me.DataContext = value
        End Set
    End Property
End Class
