''' <summary>
''' Property marker with a TryParse flag that is True when applied without arguments, because the
''' optional constructor argument overrides the False initializer.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class ObjectNameAttribute : Inherits Attribute

    Private ReadOnly _tryParse As Boolean = False

    Public ReadOnly Property TryParse As Boolean
        Get
            Return _tryParse
        End Get
    End Property

    Public Sub New(Optional ByVal tryParse As Boolean = True)
        _tryParse = tryParse
    End Sub
End Class
