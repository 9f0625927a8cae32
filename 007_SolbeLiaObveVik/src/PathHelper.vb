' Answers path questions by inspecting the string alone, without touching the file system: the
' directory part of a path, and whether it starts with a separator or a drive letter.
Imports System.IO

Namespace SolbeLia.ObveVik
Public Class PathHelper
#Region "Shared Methods"
    Public Shared Function GetDirectoryName( _
        ByVal fullPath As String _
        ) As String
        Dim directoryName As String
        If String.IsNullOrEmpty(fullPath) Then
            directoryName = String.Empty
        Else
            'Get the last directory separator.
            Dim index As Integer = fullPath.LastIndexOf(Path.DirectorySeparatorChar)
            If index > 0 Then
                directoryName = fullPath.Substring(0, index)
            Else
                directoryName = String.Empty
            End If
        End If
        Return directoryName
    End Function

    Public Shared Function IsPathRooted( _
        ByVal path As String _
        ) As Boolean
        ' A null path throws when Length is read, and C:x counts as rooted since only two
        ' characters are checked.
        Dim isRooted As Boolean = False
        Dim separator As Char = System.IO.Path.DirectorySeparatorChar
        Dim volumeSeparator As Char = System.IO.Path.VolumeSeparatorChar
        'Is UNC or does it start with a drive?
        isRooted = (path.Length >= 1 AndAlso path.StartsWith(separator)) Or (path.Length >= 2 AndAlso (PathHelper.IsValidDriveChar(path(0)) And path(1) = volumeSeparator))
        Return isRooted
    End Function

    Public Shared Function IsValidDriveChar( _
        ByVal c As Char _
        ) As Boolean

        ' OR-ing with &H20 folds ASCII uppercase onto lowercase, so 'D' (68) becomes 100 and falls
        ' within 97 to 122.
        Dim lower As Integer = Convert.ToInt32(c) Or &H20
        Dim firstLower As Integer = 97
        Dim lastLower As Integer = 122
        Return (lower >= firstLower AndAlso lower - firstLower <= lastLower - firstLower)
    End Function
#End Region
End Class

End Namespace
