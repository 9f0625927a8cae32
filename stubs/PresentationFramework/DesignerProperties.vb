' Stands in for System.ComponentModel.DesignerProperties of WPF's PresentationFramework where the runtime has no WPF
' (Mono): an element is in design mode only where a designer set the attached property, which no designer does here.
Imports System.Windows

Namespace System.ComponentModel

    Public NotInheritable Class DesignerProperties

        Private Sub New()
        End Sub

        Public Shared ReadOnly IsInDesignModeProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsInDesignMode", GetType(Boolean), GetType(DesignerProperties), New PropertyMetadata(False))

        Public Shared Function GetIsInDesignMode(element As DependencyObject) As Boolean
            If element Is Nothing Then Throw New ArgumentNullException("element")
            Return CBool(element.GetValue(IsInDesignModeProperty))
        End Function

    End Class

End Namespace
