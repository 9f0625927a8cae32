' Code-behind for the editor container: the presenter is kept as the DataContext, and the control
' publishes a read-only IsNarrow flag computed from its own rendered width. Each layout pass that
' changes ActualWidth re-evaluates the flag against a fixed threshold of 300.
Imports SolbeLia.ObveVik

<Interfaces.Application.Represents(GetType(EditorContainerPresenter))>
Partial Public Class EditorContainerView
    Inherits UserControl
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' IsNarrow defaults to False, so it stays False until the first ActualWidth change is seen.
    ''' </summary>
    Public Shared ReadOnly IsNarrowProperty As DependencyProperty = DependencyProperty.Register("IsNarrow", GetType(Boolean), GetType(EditorContainerView), New PropertyMetadata(False))

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    Public ReadOnly Property IsNarrow As Boolean
        Get
            ' There is no public setter; only OnPropertyChanged writes this value.
            Return CBool(GetValue(IsNarrowProperty))
        End Get
    End Property

    ''' <summary>
    ''' The base call runs first, so normal dependency property handling is done before IsNarrow is
    ''' updated.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ActualWidthProperty Then
            ' With a width of 299.5 the flag becomes True; at exactly 300 it is False.
            If CDbl(e.NewValue) < 300 Then

                SetValue(IsNarrowProperty, True)
            Else

                SetValue(IsNarrowProperty, False)
            End If
        End If
    End Sub

End Class
