Imports System
Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Class to find controls on your loaded user interface
''' </summary>
Public Class ElementFinder

    ''' <summary>
    ''' Select the Framework element by Name in your UI tree.
    ''' </summary>
    ''' <param name="root">Root</param>
    ''' <param name="name">The element name</param>
    ''' <returns>The found element or Nothing</returns>
    Public Shared Function GetFrameworkElementByName(ByVal root As Media.Visual, ByVal name As String) As FrameworkElement
        ' Depth-first search that returns the first match. Root itself is never compared. Only
        ' subtrees under FrameworkElement children are searched, and only elements already in
        ' the visual tree can be found.
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(root) - 1
            Dim uiComponent As Visual = DirectCast(VisualTreeHelper.GetChild(root, i), Visual)
            Dim cntControl As FrameworkElement = TryCast(uiComponent, FrameworkElement)
            If cntControl IsNot Nothing Then
                If cntControl.Name = name Then
                    Return cntControl
                Else
                    cntControl = GetFrameworkElementByName(uiComponent, name)
                    If cntControl IsNot Nothing Then
                        Return cntControl
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function
End Class
