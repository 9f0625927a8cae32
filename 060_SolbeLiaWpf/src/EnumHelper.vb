' Gives typed access to an enum's values and names through Enum.GetValues and Enum.GetNames. The
' protected constructor leaves only the shared members and subclasses in use.
Imports System.Windows

Public Class EnumHelper(Of T)
    Protected Sub New()
    End Sub
    Public Shared ReadOnly Property Values() As T()
        Get
            Return DirectCast([Enum].GetValues(GetType(T)), T())
        End Get
    End Property

    Public Shared ReadOnly Property Names() As String()
        Get
            Return [Enum].GetNames(GetType(T))
        End Get
    End Property
End Class

Friend Class EnumHelperExample
    Inherits EnumHelper(Of MessageBoxResult)

End Class
