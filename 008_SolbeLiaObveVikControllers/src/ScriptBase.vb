' Base class for scripts: it passes object references to ActualScriptBase and keeps its startup
' and shutdown. Properties_OK and Properties_Cancel are overridable hooks that return empty
' strings.
Imports SolbeLia.Scripting
Public Class ScriptBase
    Inherits SolbeLia.Scripting.ActualScriptBase

    Public Sub New(ByVal objectReferences As ObjectReferenceCollection)
        MyBase.New(objectReferences)
    End Sub

    Public Overrides Sub InitializeScript()
        MyBase.InitializeScript()
    End Sub

    Public Overrides Sub TerminateScript()
        MyBase.TerminateScript()

    End Sub

    Public Overridable Function Properties_OK() As String
        Return ""
    End Function

    Public Overridable Function Properties_Cancel() As String
        Return ""
    End Function


    Public Overridable Function [Date]() As String
        ' Fixed format with day, month and year separated by dots, independent of culture.
        Return System.DateTime.Now.ToString("dd.MM.yyyy")
    End Function


End Class
