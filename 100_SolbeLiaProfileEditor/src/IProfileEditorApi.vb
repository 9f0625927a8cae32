' Lets COM clients, late-bound or early-bound through the dual interface, call Activate and read
' ActiveProfilePath.
Imports System.Runtime.InteropServices


<ComVisible(True)>
<Guid("399d36f4-7e9b-44c1-8d14-711f5c23dfa9")>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface IProfileEditorApi


    Sub Activate()

    ReadOnly Property ActiveProfilePath As String

End Interface
