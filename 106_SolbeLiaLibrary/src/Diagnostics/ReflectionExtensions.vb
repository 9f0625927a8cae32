' Extension formatting a method as its declaring type's short name, a dot and the method name.
Imports System.Reflection

Namespace Diagnostics
Public Module ReflectionExtensions

    <System.Runtime.CompilerServices.Extension()> _
    Public Function FullName(method As MethodBase) As String
        Return String.Format("{0}.{1}", method.DeclaringType.Name, method.Name)
    End Function

End Module
End Namespace
