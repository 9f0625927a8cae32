' Drives Excel's DropDowns form control through late binding, holding it as Object, so this file
' needs Option Strict off. CreateDropdown places a dropdown whose list and linked cell live on the
' sheet named by listName. GetDropDownLinkedRangeName reads those two addresses back as one
' string.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Module LateBoundFunctions

    Friend Sub CreateDropdown(sheet As Excel.Worksheet, ByVal listName As String, ByVal itemCount As Integer)
        Dim dropdown = DirectCast(sheet.DropDowns.Add(100, 150, 100, 15.75), Object)

        ' The list starts at row 3, so the last row is itemCount + 2; for listName "Data" and
        ' itemCount 5 this gives "'Data'!$A$3:$A$7".
        dropdown.ListFillRange = "'" & listName & "'!$A$3:$A$" & CStr(itemCount + 2)
        dropdown.LinkedCell = "'" & listName & "'!$A$1"
        dropdown.Display3DShading = True
        Marshal.ReleaseComObject(dropdown)
        dropdown = Nothing
    End Sub

    Friend Function GetDropDownLinkedRangeName(ByVal dropDown As Object) As String
        Dim LinkedRangeAddress As String = Nothing
        Try
            LinkedRangeAddress = CStr(dropDown.LinkedCell)
        Catch ex As COMException
            Return String.Empty
        End Try
        Dim LinkedRangeAddressDataList As String = Nothing
        Try
            LinkedRangeAddressDataList = CStr(dropDown.ListFillRange)
        Catch ex As Exception
        End Try
        If LinkedRangeAddressDataList IsNot Nothing Then
            ' The result has the form "list;linked", for example "'Data'!$A$3:$A$7;'Data'!$A$1". A
            ' COM error on LinkedCell returns String.Empty, while a failed ListFillRange read
            ' drops only the list part.
            LinkedRangeAddress = String.Concat(LinkedRangeAddressDataList, ";", LinkedRangeAddress)
        End If
        Return LinkedRangeAddress
    End Function
End Module
