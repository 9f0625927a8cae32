' Stands in for System.Windows.Application.LoadComponent of WPF's PresentationFramework where the runtime has no WPF
' (Mono): a XAML class's generated InitializeComponent calls it with the component's compiled markup (BAML), which
' can't be read without WPF. It builds nothing: the component stays as its constructor made it, without the content
' and the named elements of its markup.
Namespace System.Windows

    Public Class Application

        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            If component Is Nothing Then Throw New ArgumentNullException("component")
            If resourceLocator Is Nothing Then Throw New ArgumentNullException("resourceLocator")
        End Sub

    End Class

End Namespace
