Imports System.Runtime.InteropServices

' The add-in's COM interface as 011 declares it (011_SolbeLiaObveVikSolidWorksAddin/src/IObveVikAddIn.vb), held here
' until 011 builds; then this file leaves the build and this project references 011 (or both reach one copy below them).
Namespace Global.SolbeLia.ObveVik.SolidWorksAddin

    <Guid("219D62A5-35D6-43E6-A8A0-BF5E887FD108")>
    <InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IObveVikAddIn

        Function GetActiveProfileName() As String

        Sub LoadProfile(ByVal fileName As String)

        Sub ReloadProfile()

    End Interface

End Namespace
