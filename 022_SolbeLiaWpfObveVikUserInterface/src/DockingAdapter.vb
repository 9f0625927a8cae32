''' <summary>
''' Holds a part of a view that docks beside the rest while there is room, and below it when
''' <see cref="ForceNarrow"/> is set.
''' </summary>
Public Class DockingAdapter
    Inherits ContentControl

    Public Shared ReadOnly ForceNarrowProperty As DependencyProperty =
        DependencyProperty.Register("ForceNarrow", GetType(Boolean), GetType(DockingAdapter))

    Public Property ForceNarrow As Boolean
        Get
            Return CBool(GetValue(ForceNarrowProperty))
        End Get
        Set(value As Boolean)
            SetValue(ForceNarrowProperty, value)
        End Set
    End Property

End Class
