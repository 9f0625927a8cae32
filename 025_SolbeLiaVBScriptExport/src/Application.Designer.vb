Option Strict On
Option Explicit On

Imports System

Partial Class Application

    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <Global.System.Diagnostics.DebuggerHidden()> _
        Get
            Dim ___Info As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo = New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
            Return ___Info
        End Get
    End Property
End Class
