' Assembly-level attribute whose group name replaces the assembly name as StructuredTraceSource's
' key, so assemblies naming one group share a source; a null or empty name throws.
Namespace Diagnostics
<System.AttributeUsage(System.AttributeTargets.Assembly)>
Public Class TraceSourceGroupAttribute
    Inherits Attribute

    Private _groupName As String

    Public Sub New(groupName As String)
        If String.IsNullOrEmpty(groupName) Then Throw New InvalidOperationException("groupName cannot be null or empty string.")
        _groupName = groupName
    End Sub

    ReadOnly Property GroupName() As String
        Get
            Return _groupName
        End Get
    End Property

End Class
End Namespace
