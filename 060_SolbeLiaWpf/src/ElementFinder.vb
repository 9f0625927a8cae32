' Searches a visual tree depth-first for the first FrameworkElement with a given Name and returns
' Nothing when none matches.
Imports System
Imports System.Windows
Imports System.Windows.Media

Public Class ElementFinder


    Public Shared Function GetFrameworkElementByName(
          root As Visual,
          name As String
          ) As FrameworkElement

        ' The search only descends into FrameworkElement children, so elements below a plain
        ' Visual are never found, and the root itself is never compared.
        For index As Integer = 0 To VisualTreeHelper.GetChildrenCount(root) - 1
            Dim child As Visual = DirectCast(VisualTreeHelper.GetChild(root, index), Visual)

            Dim fe As FrameworkElement = TryCast(child, FrameworkElement)
            If fe IsNot Nothing Then
                If fe.Name = name Then
                    Return fe
                End If

                fe = GetFrameworkElementByName(child, name)
                If fe IsNot Nothing Then
                    Return fe
                End If
            End If
        Next

        Return Nothing
    End Function

End Class
