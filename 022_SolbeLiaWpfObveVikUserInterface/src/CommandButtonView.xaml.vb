' Code-behind for a button view that stores its presenter in DataContext, so bindings resolve
' against it. It also keeps an IsNarrow flag that is recomputed whenever the control's rendered
' width changes.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(CommandButtonPresenter))>
Public Class CommandButtonView : Inherits UserControl : Implements IView

    Public Shared ReadOnly IsNarrowProperty As DependencyProperty = DependencyProperty.Register("IsNarrow", GetType(Boolean), GetType(CommandButtonView), New PropertyMetadata(False))

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Public ReadOnly Property IsNarrow As Boolean
        Get
            Return CBool(GetValue(IsNarrowProperty))
        End Get
    End Property

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ActualWidthProperty Then
            ' The comparison is strict: a width of 299.5 sets IsNarrow to True, while exactly 300
            ' sets it to False.
            If CDbl(e.NewValue) < 300 Then
                SetValue(IsNarrowProperty, True)
            Else
                SetValue(IsNarrowProperty, False)
            End If
        End If
    End Sub

End Class
