Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(TextDefaultValueEditorPresenter))>
Partial Public Class TextDefaultValueView
    Implements IView

    ''' <summary>
    ''' Named XAML elements exist only after InitializeComponent, so code that touches them must
    ''' follow that call.
    ''' </summary>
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
            DataContext = value
        End Set
    End Property


End Class
