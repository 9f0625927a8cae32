' WPF view marked as representing QueryListEditorPresenter in the Light and Dark themes, holding
' that presenter as its DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(QueryListEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
    Public Class QueryListEditorView2
Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the XAML-defined content. An explicit constructor must call this itself, or the view's
    ''' controls are never created.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
