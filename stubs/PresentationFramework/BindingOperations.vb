' Stands in for System.Windows.Data.BindingOperations (and BindingExpressionBase) of WPF's PresentationFramework where
' the runtime has no WPF (Mono), as a shell: without WPF's binding engine no target property is bound, so the target
' keeps its value and no expression is made.
Namespace System.Windows.Data

    Public MustInherit Class BindingExpressionBase
    End Class

    Public NotInheritable Class BindingOperations

        Private Sub New()
        End Sub

        Public Shared Function SetBinding(target As DependencyObject, dp As DependencyProperty, binding As BindingBase) As BindingExpressionBase
            If target Is Nothing Then Throw New ArgumentNullException("target")
            If dp Is Nothing Then Throw New ArgumentNullException("dp")
            If binding Is Nothing Then Throw New ArgumentNullException("binding")
            Return Nothing
        End Function

    End Class

End Namespace
