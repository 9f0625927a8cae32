Imports System.Diagnostics
Imports System.Security.Permissions
Imports System.Windows.Forms

#If TRACE Then
Namespace Diagnostics
Public Class TextboxTraceListener
    Inherits TraceListener

    ' Create a delegate to callback safely
    Private Delegate Sub PutTextDelegate(Value As String)

    ' Store a reference to our Textbox (or RichTextbox)
    Private _textbox As TextBoxBase

    ' We will pass the TextBox in on creation
    Public Sub New(Textbox As TextBoxBase)
        _textbox = Textbox
    End Sub

    ' Create a method that will allow us to run in any thread
    Private Sub PutText(Value As String)

        ' A control may only be touched on its creating thread; Invoke marshals the call there and
        ' blocks until it runs.
        If _textbox.InvokeRequired Then ' When called from another thread
            ' Use the Invoke method to get back to the main thread
            _textbox.Invoke(New PutTextDelegate(AddressOf PutText), Value)
        Else
            ' When on the main thread, just set the Text property
            _textbox.AppendText(Value)
            _textbox.ScrollToCaret()
        End If

    End Sub

    ' Override the appropriate Write/WriteLine method
    Public Overrides Sub Write(message As String)
        Me.PutText(message)
    End Sub

    Public Overrides Sub WriteLine(message As String)

        ' Only WriteLine honours NeedIndent, so Write output is never indented.
        If Me.NeedIndent Then
            WriteIndent()
        End If

        Me.PutText(message + vbCrLf)
    End Sub

    Public Overrides Sub Fail(message As String)
        WriteLine("*---Error:---*")
        WriteLine(message)
    End Sub

    Protected Overrides Sub WriteIndent()
        ' Width is IndentLevel times IndentSize spaces, e.g. level 2 with size 4 gives 8.
        PutText(Space(IndentLevel * IndentSize))
    End Sub

End Class
End Namespace
#End If
