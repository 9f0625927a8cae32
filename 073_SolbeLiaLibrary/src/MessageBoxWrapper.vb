''' <summary>
''' Shows message boxes through shorter overloads, each of which fills a missing title, button set
''' or icon with empty, OK or None and passes on to the full version. That version creates a Form it
''' never shows, makes it topmost and uses it as the dialog's owner so the box appears above other
''' windows. It then disposes the form once the dialog closes.
''' </summary>
Public Class MessageBoxWrapper

    Public Shared Function Show(ByVal message As String) As Windows.Forms.DialogResult
        Return Show(message, String.Empty, Windows.Forms.MessageBoxButtons.OK)
    End Function

    Public Shared Function Show(ByVal message As String, ByVal title As String) As Windows.Forms.DialogResult
        Return Show(message, title, Windows.Forms.MessageBoxButtons.OK)
    End Function

    Public Shared Function Show(ByVal message As String, ByVal title As String, ByVal buttons As Windows.Forms.MessageBoxButtons) As Windows.Forms.DialogResult
        Return Show(message, title, buttons, Windows.Forms.MessageBoxIcon.None)
    End Function

    Public Shared Function Show(ByVal message As String, ByVal title As String, ByVal buttons As Windows.Forms.MessageBoxButtons, ByVal icon As Windows.Forms.MessageBoxIcon) As Windows.Forms.DialogResult
        Dim owner As New Windows.Forms.Form()
        owner.Focus()
        owner.BringToFront()
        owner.TopMost = True

        Show = Windows.Forms.MessageBox.Show(owner, message, title, buttons, icon)
        owner.Dispose()
    End Function

End Class
