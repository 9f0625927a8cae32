''' <summary>
''' Callback result that also carries an EPDM task status value.
''' </summary>
Public Class TaskRunResult
    Inherits CallbackResult
    Public Property Status As EPDM.Interop.epdm.EdmTaskStatus

End Class
