' Builds one editor presenter from an ItemGridCellContent DataContext and exposes it through the
' EditorPresenter dependency property for binding. The editor is created only when none exists,
' asked for its initial value, and disposed when DataContext becomes Nothing.
Imports System.Threading
Imports SolbeLia.ObveVik

Partial Public Class ItemGridCellEditorView

    Public Shared ReadOnly EditorPresenterProperty As DependencyProperty = DependencyProperty.Register("EditorPresenter", GetType(InputPresenterBase), GetType(ItemGridCellEditorView), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Owned by this view; it is created and disposed only in CreateEditor.
    ''' </summary>
    Private _editor As InputPresenterBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property EditorPresenter As InputPresenterBase
        Get
            Return GetValue(EditorPresenterProperty)
        End Get
    End Property

    Private Sub CreateEditor()
        If DataContext Is Nothing Then
            If _editor IsNot Nothing Then
                _editor.Dispose()
                _editor = Nothing
            End If
        Else

            If _editor Is Nothing Then
                ' DataContext must be an ItemGridCellContent here, or this conversion throws.
                Dim presenter As ItemGridCellContent = DataContext
                _editor = presenter.CreateEditorPresenter
                ' Requests the first value without cancellation, before the editor is published to
                ' bindings.
                _editor.RequestUpdateValue(CancellationToken.None)
                SetValue(EditorPresenterProperty, _editor)
            End If
        End If

    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Each DataContext change, including a change to Nothing, goes through CreateEditor.
        If e.Property Is DataContextProperty Then
            CreateEditor()
        End If
    End Sub
End Class
