''' <summary>
''' Omit rule for suppressed components. By default IncludeSuppressedComponents is true and nothing
''' is omitted. Setting it false omits exactly the components whose IsSuppressed is true.
''' </summary>
Public Class SuppressedOmitRule
    Inherits ComponentOmitRule

    Private _includeSuppressedComponents As Boolean = True

    Public Property IncludeSuppressedComponents() As Boolean
        Get
            Return _includeSuppressedComponents
        End Get
        Set(ByVal value As Boolean)
            _includeSuppressedComponents = value
        End Set
    End Property

    Public Overrides Function Omit(ByVal component As Component) As Boolean
        If IncludeSuppressedComponents Then
            Return False
        Else
            Return component.IsSuppressed
        End If
    End Function
End Class
