' Stands in for SolidWorks.Interop.swpublished (SolidWorks API): the interfaces an add-in implements so
' that the host can connect it (ISwAddin/SwAddin) and identify it as a partner product (SwPEManager).
Namespace SolidWorks.Interop.swpublished

    Public Interface ISwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface

    Public Interface SwAddin : Inherits ISwAddin
    End Interface

    Public Interface ISwPEManager
        Sub IdentifyToSW(classFactory As Object)
    End Interface

    Public Interface SwPEManager : Inherits ISwPEManager
    End Interface

End Namespace
