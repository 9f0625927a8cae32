' Stands in for System.Windows.ResourceDictionary of WPF's PresentationFramework where the runtime has no WPF (Mono):
' a dictionary of resources by key; it loads no XAML and merges no dictionaries.
Namespace System.Windows

    Public Class ResourceDictionary

        Private ReadOnly _resources As New Hashtable()

        Public Sub Add(key As Object, value As Object)
            _resources.Add(key, value)
        End Sub

        Public Function Contains(key As Object) As Boolean
            Return _resources.Contains(key)
        End Function

        Default Public Property Item(key As Object) As Object
            Get
                Return _resources(key)
            End Get
            Set(value As Object)
                _resources(key) = value
            End Set
        End Property

    End Class

End Namespace
