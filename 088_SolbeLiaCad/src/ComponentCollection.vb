Imports System.Collections.ObjectModel

''' <summary>
''' The child components of one component, or a list of components that no component owns.
''' </summary>
Public Class ComponentCollection
    Inherits ObservableCollection(Of Component)

    Private _owner As Component

    Public Sub New()
    End Sub

    Public Sub New(ByVal owner As Component)
        _owner = owner
    End Sub

    Public ReadOnly Property Owner As Component
        Get
            Return _owner
        End Get
    End Property
End Class
