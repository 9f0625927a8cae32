' Sends a command's keystroke string to the SolidWorks main window. Execute first brings the frame
' window to the foreground and gives it focus, because SendKeys delivers input to whichever window
' has focus. SendWait then blocks until the keys are processed.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop
Namespace SolbeLia.SolidWorks.CadSession
Public Class SendKeysCommandImplementation
    Inherits ModelingCommandImplementation(Of SolbeLia.Interfaces.Cad.SendKeysCommand)

    Friend Sub New(info As SolbeLia.Interfaces.Cad.SendKeysCommand, context As Cad.DocumentContext)
        MyBase.New(info, context)
    End Sub

    <DllImport("USER32.DLL")>
    Private Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function
    <DllImport("USER32.DLL")>
    Private Shared Function SetFocus(hWnd As IntPtr) As IntPtr
    End Function

    Public Overrides Sub Execute(token As Threading.CancellationToken)
        Dim frame As SldWorks.Frame = CType(Context.SolidWorks.Frame, SldWorks.Frame)
        ' GetHWndx64 returns the frame handle as a 64-bit integer, which is wrapped as an IntPtr
        ' for the Win32 calls.
        Dim handle As New IntPtr(frame.GetHWndx64())
        SetForegroundWindow(handle)
        SetFocus(handle)
        System.Windows.Forms.SendKeys.SendWait(Command.Keystrokes)
    End Sub
End Class
End Namespace
