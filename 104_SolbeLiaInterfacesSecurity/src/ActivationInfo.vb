''' <summary>
''' Pairs a key string with an ActivationContext; both are Nothing until assigned.
''' </summary>
Public Class ActivationInfo

    <Clonable()>
    Public Property Key() As String

    <Clonable()>
    Public Property Context() As ActivationContext

End Class
