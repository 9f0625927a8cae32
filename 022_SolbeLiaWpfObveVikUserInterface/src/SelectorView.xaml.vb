' Selector view code-behind that passes user input to the presenter held in DataContext. The Clear
' menu item and the Delete and Backspace keys call RemoveSelection, which needs a
' DimensionSelectorPresenter. Any mouse press toggles IsActive, which needs only a
' SelectorPresenter.
Imports SolbeLia.ObveVik

<Interfaces.Application.Represents(GetType(SelectorPresenter))>
Partial Public Class SelectorView
    Implements Interfaces.Application.IView
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub ClearMenuItem_Click(sender As Object, e As RoutedEventArgs)
        ' Throws if the presenter is not a DimensionSelectorPresenter.
        CType(Presenter, DimensionSelectorPresenter).RemoveSelection()

    End Sub

    Private Sub SelectorView_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
        Select Case e.Key
            ' The preview event tunnels, so these keys reach this handler before any child
            ' control.
            Case Key.Delete,
                 Key.Back
                CType(Presenter, DimensionSelectorPresenter).RemoveSelection()
                ' Marked handled so child controls do not also process the key.
                e.Handled = True
        End Select

    End Sub

    Private Sub SelectorView_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.PreviewMouseDown
        Dim presenter = CType(DataContext, SelectorPresenter)
        ' Any button press anywhere in the view, including on child controls, flips the state, so
        ' two presses return it to where it was.
        presenter.IsActive = Not presenter.IsActive
    End Sub

End Class
