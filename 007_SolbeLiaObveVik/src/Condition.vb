' Mutable Boolean shared through the condition stack: child activities write Value, and enclosing
' activities read it.
Namespace SolbeLia.ObveVik
Public Class Condition

    Private _Value As Boolean
    Public Property Value As Boolean
        Get
            Return _Value
        End Get
        Set(value As Boolean)
            _Value = value
        End Set
    End Property
    
End Class
End Namespace
