' Unloads a SolidWorks add-in by path. Any nonzero result from UnloadAddIn is raised as
' AddinLoadFailedException, carrying the same code in both the message and the exception.
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.SolidWorks.CadSession
Public Class UnloadAddinCommandImplementation
    Inherits AddinCommandImplementation(Of UnloadSolidWorksAddInCommand)

    Friend Sub New(info As UnloadSolidWorksAddInCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Protected Overrides Sub DoOperation(addinName As String, addinPath As String)
        Dim result As Integer = Context.SolidWorks.UnloadAddIn(addinPath)

        If result <> 0 Then
            Throw New AddinLoadFailedException(String.Format("Failed to unload addin {0}, error = {1}", addinName, result), result)
        End If
    End Sub
End Class
End Namespace
