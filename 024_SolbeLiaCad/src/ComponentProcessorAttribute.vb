''' <summary>
''' Class-level attribute holding one read-only flag, IsPublic, which the constructor sets; the
''' parameterless form passes False to it.
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Public Class ComponentProcessorAttribute
    Inherits Attribute

    Dim _isPublic As Boolean
    Public Sub New(isPublic As Boolean)
        _isPublic = isPublic
    End Sub

    Public Sub New()
        Me.New(False)
    End Sub

    Public ReadOnly Property IsPublic As Boolean
        Get
            Return _isPublic
        End Get
    End Property
End Class
