' Exposes SolidWorks add-in lookup through IAddinService: GetAddinObject hands the class name to
' the stored SldWorks instance and returns whatever object that call gives back.
Imports SolbeLia.Interfaces

<CLSCompliant(False)>
Public Class AddinService
    Implements IAddinService

    Private _solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks

    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks)
        _solidWorks = solidWorks
    End Sub

    Public Function GetAddinObject(ByVal className As String) As Object Implements IAddinService.GetAddinObject
        Return _solidWorks.GetAddInObject(className)
    End Function
End Class
