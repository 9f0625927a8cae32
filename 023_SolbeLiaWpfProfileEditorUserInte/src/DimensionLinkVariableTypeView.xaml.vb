' Shows the dimension-link variable type editor, keeps its presenter in DataContext for bindings,
' and clears the parts list selection once focus really leaves the list.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DimensionLinkVariableTypeEditorPresenter))>
Partial Public Class DimensionLinkVariableTypeView
        Inherits UserControl
        Implements IView

    Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.            

        End Sub

    ''' <summary>
    ''' Getter and setter share DataContext, so setting the presenter rebinds the whole view.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private Sub DimensionLinkPartsList_LostFocus(sender As Object, e As RoutedEventArgs)
        ' The selection is kept while the pointer is over DefinitionArea or focus has only moved
        ' inside the list.
        If DefinitionArea.IsMouseOver = False AndAlso DimensionLinkPartsList.IsKeyboardFocusWithin = False Then
            DimensionLinkPartsList.SelectedItem = Nothing
        End If
    End Sub
End Class
