' Builds an editor presenter for a grid cell from its DataContext, which must be an
' ItemGridCellContent. The editor is published through the read-only EditorPresenter property for
' XAML to bind. Each DataContext change runs CreateEditor, which disposes the editor once the
' context becomes Nothing.
Imports System.Windows


Partial Public Class ItemGridCellEditorView2

    Public Shared ReadOnly EditorPresenterProperty As DependencyProperty = _
           DependencyProperty.Register(
           "EditorPresenter", GetType(SolbeLia.ObveVik.InputPresenterBase),
           GetType(ItemGridCellEditorView2),
           New PropertyMetadata(Nothing))

#Region "Public Properties"

    Public ReadOnly Property EditorPresenter As SolbeLia.ObveVik.InputPresenterBase
        Get
            Return GetValue(EditorPresenterProperty)
        End Get
    End Property

#End Region

#Region "Private  Fields"

    ''' <summary>
    ''' Owned by this view: it is created from the cell content and disposed here when the
    ''' DataContext is cleared.
    ''' </summary>
    Private _editor As SolbeLia.ObveVik.InputPresenterBase

#End Region

#Region "Private Methods"

    Private Sub CreateEditor()

        If DataContext Is Nothing Then

            If _editor IsNot Nothing Then

                _editor.Dispose()
                _editor = Nothing

            End If
        Else

            ' An existing editor is kept, so a change from one non-Nothing DataContext to another
            ' reuses the editor built for the first.
            If _editor Is Nothing Then

                Dim content = CType(DataContext, ItemGridCellContent)
                _editor = content.CreateEditorPresenter

                ' Requests an initial value load, with no cancellation, before the editor is
                ' exposed to bindings.
                _editor.RequestUpdateValue(System.Threading.CancellationToken.None)
                SetValue(EditorPresenterProperty, _editor)

            End If
        End If

    End Sub

#End Region

#Region "Protected Methods"

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)

        MyBase.OnPropertyChanged(e)

        If e.Property Is Windows.FrameworkElement.DataContextProperty Then
            CreateEditor()
        End If


    End Sub

#End Region
End Class
