Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.SolidWorks.CadSession
''' <summary>
''' Base of the commands that load or unload a SolidWorks add-in. The add-in is named by its class id
''' (ProgId); its file is the CodeBase of its COM registration, its name the title it registered with
''' SolidWorks (the class id where it has none).
''' </summary>
Public MustInherit Class AddinCommandImplementation(Of T As SolidWorksAddInCommand)
    Inherits ModelingCommandImplementation(Of T)

    Protected Sub New(info As T, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Protected MustOverride Sub DoOperation(addinName As String, addinPath As String)

    Public Overrides Sub Execute(token As CancellationToken)
        Dim clsId As String = Command.ProgId.ToString("B")
        Dim addinPath As String = Nothing
        Using regKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(String.Format("CLSID\{0}\InprocServer32", clsId), False)
            If regKey IsNot Nothing AndAlso regKey.GetValue("CodeBase") IsNot Nothing Then
                addinPath = New Uri(CStr(regKey.GetValue("CodeBase"))).LocalPath
            End If
        End Using
        If addinPath Is Nothing Then
            Throw New AddinLoadFailedException(String.Format("Add-in {0} is not registered.", clsId), 0)
        End If

        Dim addinName As String = clsId
        Using titleKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\SolidWorks\Addins\" & clsId, False)
            If titleKey IsNot Nothing Then addinName = CStr(titleKey.GetValue("Title", clsId))
        End Using

        DoOperation(addinName, addinPath)
    End Sub
End Class
End Namespace
