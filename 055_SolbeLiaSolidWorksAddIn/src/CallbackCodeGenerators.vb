' Turns lists of callback method names into sample Visual Basic source text. The base class only
' stores the invoke and enable name lists and returns an empty string. The StringBuilder subclass
' writes one stub Sub for each invoke name and one stub Function for each enable name, with a
' blank line between the two blocks.
Imports System.Collections.Generic

Friend Class CallbackCodeGenerator

    'Lists of all call back method names.
    Protected _invokeMethodNames As IEnumerable(Of String)
    Protected _enableMethodNames As IEnumerable(Of String)

    Protected Sub New(invokeMethodNames As IEnumerable(Of String), enableMethodNames As IEnumerable(Of String))
        _invokeMethodNames = invokeMethodNames
        _enableMethodNames = enableMethodNames
    End Sub

    Friend Overridable Function GenerateSampleCode() As String
        'Define value to be overridden in derived classes.
        Return String.Empty
    End Function

End Class

Friend Class StringBuilderCallbackCodeGenerator
    Inherits CallbackCodeGenerator

    Friend Sub New(invokeMethodNames As IEnumerable(Of String), enableMethodNames As IEnumerable(Of String))
        MyBase.New(invokeMethodNames, enableMethodNames)
    End Sub

    Friend Overrides Function GenerateSampleCode() As String

        Dim sb As New Text.StringBuilder()

        ' For the name "File_Save_Invoke" this emits "Public Sub File_Save_Invoke()", a
        ' tab-indented call line and "End Sub", each on its own line.
        For Each name In _invokeMethodNames
            sb.AppendLine(String.Format("Public Sub {0}()", name))
            sb.Append(vbTab)
            sb.AppendLine("CommandManager.InvokeCommand()")
            sb.AppendLine("End Sub")
        Next

        ' The blank line is written even when both lists are empty, so the result is then a single
        ' line break.
        sb.AppendLine(String.Empty)

        For Each name In _enableMethodNames
            sb.AppendLine(String.Format("Public Function {0}() As Integer", name))
            sb.Append(vbTab)
            sb.AppendLine("Return CommandManager.GetCommandState()")
            sb.AppendLine("End Function")
        Next

        Return sb.ToString()
    End Function

End Class
