' Extension giving a thread's name for log text, or its managed thread id when the name is empty.
Imports System.Threading

Public Module ThreadExtensions
    <System.Runtime.CompilerServices.Extension()> _
    Public Function NameOrId(thread As Thread) As String
        If String.IsNullOrEmpty(thread.Name) Then
            Return thread.ManagedThreadId.ToString
        Else
            Return thread.Name
        End If
    End Function
End Module
