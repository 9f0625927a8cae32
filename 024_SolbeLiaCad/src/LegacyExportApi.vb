' Shows Windows Forms dialogs so a script can pick a file to open, a file name to save under, or a
' folder, and passes values through String.Format for text output. Each dialog method builds a
' fresh dialog, seeds it from its arguments, and returns the chosen path only when ShowDialog
' reports OK. The methods share no state, so they can be called in any order.
Imports Microsoft.VisualBasic

''' <summary>
''' Exposed to export scripts as CustomExport. The dialog helpers return an empty string when the
''' user cancels.
''' </summary>
Public Class LegacyExportApi

    Public Function GetOpenFileName(ByVal fileName As String, ByVal initialDirectory As String, _
                                    Optional ByVal filter As String = "Text files (*.txt)|*.txt", _
                                    Optional ByVal defaultExtension As String = ".txt") As String

        ' Starts empty so that any dialog result other than OK, such as Cancel, falls through to
        ' the empty return.
        Dim result As String = String.Empty

        Dim dialog As New System.Windows.Forms.OpenFileDialog
        dialog.InitialDirectory = initialDirectory
        dialog.FileName = fileName
        ' Filter takes description|pattern pairs; a string that breaks this form makes the setter
        ' throw ArgumentException.
        dialog.Filter = filter
        ' A typed name without an extension gets this one added, so typing report with the
        ' defaults returns report.txt.
        dialog.DefaultExt = defaultExtension
        If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            result = dialog.FileName
        End If
        Return result

    End Function

    Public Function GetSaveFileName(ByVal fileName As String, ByVal initialDirectory As String, _
                                    Optional ByVal filter As String = "Text files (*.txt)|*.txt", _
                                    Optional ByVal defaultExtension As String = ".txt") As String

        Dim result As String = String.Empty

        ' SaveFileDialog asks before overwriting an existing file by default, so a returned path
        ' may name a file that already exists.
        Dim dialog As New System.Windows.Forms.SaveFileDialog
        dialog.InitialDirectory = initialDirectory
        dialog.FileName = fileName
        dialog.Filter = filter
        dialog.DefaultExt = defaultExtension
        If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            result = dialog.FileName
        End If
        Return result

    End Function

    Public Function DirectoryBrowser(ByVal initialDirectory As String) As String
        Dim result As String = String.Empty

        Dim dialog As New System.Windows.Forms.FolderBrowserDialog
        dialog.SelectedPath = initialDirectory
        ' ShowDialog is compared to OK first, and the extra = True leaves the test unchanged.
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK = True Then
            result = dialog.SelectedPath
        End If
        Return result

    End Function

    ''' <summary>
    ''' The value comes first and formatString must use .NET placeholders, so Format(3.5, "{0:F2}")
    ''' returns "3.50".
    ''' </summary>
    Public Function Format(ByVal expression As Object, ByVal formatString As String) As String
        ' The value fills only {0}; a format string citing {1} throws FormatException, and a
        ' Nothing formatString throws ArgumentNullException.
        Return String.Format(formatString, expression)
    End Function

    Public Function OpenDoc( _
ByVal fileName As String _
, Optional ByVal configuration As String = "" _
, Optional ByRef warnings As Integer = 0 _
, Optional ByRef errors As Integer = 0 _
) As Object
        Return Nothing
    End Function

    Public Function SaveDocAs( _
ByVal document As Object _
, ByVal newFileName As String _
, Optional ByRef warnings As Integer = 0 _
, Optional ByRef errors As Integer = 0 _
) As Boolean
        Return False
    End Function

    Public Function GetTickCount() As Integer
        Return 0
    End Function

End Class
