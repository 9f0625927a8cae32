' Stands in for System.Windows.Data.Binding (and its base BindingBase) of WPF's PresentationFramework where the
' runtime has no WPF (Mono), as a shell that holds its source: binding a target property (WPF's BindingExpression)
' needs WPF, so ProvideValue hands back the binding itself, as WPF does where it has no target to bind.
Imports System.Windows.Markup

Namespace System.Windows.Data

    Public MustInherit Class BindingBase
        Inherits MarkupExtension

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function

    End Class

    Public Class Binding
        Inherits BindingBase

        Public Sub New(path As String)
        End Sub

        Public Property Source As Object

    End Class

End Namespace
