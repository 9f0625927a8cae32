' Finds the nearest element of a given type at a point or above an element, climbing through the
' content parent for content elements and through the visual parent otherwise.
Imports System.Windows
Imports System.Windows.Media

Public Class UIHelpers
    Public Shared Function TryFindFromPoint(Of T As DependencyObject)(reference As UIElement, point As Point) As T
        ' InputHitTest reads the point relative to reference and gives Nothing where nothing
        ' hit-testable lies.
        Dim element = TryCast(reference.InputHitTest(point), DependencyObject)
        If element Is Nothing Then
            Return Nothing
        ElseIf TypeOf element Is T Then
            ' The hit element itself counts, so a match is returned before any parent is searched.
            Return DirectCast(element, T)
        Else
            Return TryFindParent(Of T)(element)
        End If
    End Function

    Public Shared Function TryFindParent(Of T As DependencyObject)(ByVal child As DependencyObject) As T
        'get parent item
        Dim parentObject As DependencyObject = GetParentObject(child)

        'we've reached the end of the tree
        If parentObject Is Nothing Then Return Nothing

        'check if the parent matches the type we're looking for
        Dim parent = TryCast(parentObject, T)
        If Not parent Is Nothing Then
            Return parent
        Else
            'use recursion to proceed with next level
            Return TryFindParent(Of T)(parentObject)
        End If
    End Function

    Public Shared Function GetParentObject(ByVal child As DependencyObject) As DependencyObject
        If child Is Nothing Then Return Nothing

        'handle content elements separately
        Dim contentItem As ContentElement = TryCast(child, ContentElement)
        If Not contentItem Is Nothing Then

            Dim parent As DependencyObject = ContentOperations.GetParent(contentItem)
            ' When ContentOperations.GetParent finds no parent, the logical Parent of a
            ' FrameworkContentElement is tried instead.
            If Not parent Is Nothing Then Return parent

            Dim fce As FrameworkContentElement = TryCast(contentItem, FrameworkContentElement)
            Return If(fce Is Nothing, Nothing, fce.Parent)
        End If
        Return VisualTreeHelper.GetParent(child)
    End Function
End Class
