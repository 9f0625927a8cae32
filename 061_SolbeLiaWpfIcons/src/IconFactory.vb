''' <summary>
''' Creates the icon of this assembly named by a mode or icon name: the themed variant
''' (name and theme, e.g. PartLight) first, else the icon class (name and "Icon", e.g.
''' CopyModeIcon). Unknown names give Nothing.
''' </summary>
Public Class IconFactory

    Private Shared ReadOnly _instance As New IconFactory

    Public Shared ReadOnly Property Instance As IconFactory
        Get
            Return _instance
        End Get
    End Property

    Public Function CreateIcon(ByVal themeName As String, ByVal iconName As String) As Object
        If String.IsNullOrEmpty(iconName) Then Return Nothing

        Dim iconAssembly = GetType(IconFactory).Assembly
        For Each candidate As String In {iconName & themeName, iconName & "Icon"}
            Dim iconType = iconAssembly.GetType(GetType(IconFactory).Namespace & "." & candidate, False)
            If iconType IsNot Nothing AndAlso GetType(System.Windows.UIElement).IsAssignableFrom(iconType) Then
                Return Activator.CreateInstance(iconType)
            End If
        Next

        Return Nothing
    End Function

End Class
