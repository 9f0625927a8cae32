' Loads a SolidWorks add-in from the given path. Both a fresh load and an add-in that is already
' loaded count as success. Any other result is thrown as AddinLoadFailedException, with the
' numeric code passed along and shown in the message.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession
Public Class LoadAddinCommandImplementation
    Inherits AddinCommandImplementation(Of LoadSolidWorksAddInCommand)

    Friend Sub New(info As LoadSolidWorksAddInCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Protected Overrides Sub DoOperation(addinName As String, addinPath As String)
        Dim result As swLoadAddinError_e = CType(Context.SolidWorks.LoadAddIn(addinPath), swLoadAddinError_e)

        Select Case result
            Case swLoadAddinError_e.swSuccess, swLoadAddinError_e.swAddinAlreadyLoaded
                Return
        End Select

        Throw New AddinLoadFailedException(String.Format("Failed to load addin {0}, error = {1}", addinName, result), CInt(result))
    End Sub
End Class
End Namespace
