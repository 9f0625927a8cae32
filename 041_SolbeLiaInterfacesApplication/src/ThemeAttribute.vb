''' <summary>
''' Names a theme ("Light", "Dark") a view is drawn for. A view may carry several; ViewFactory keeps
''' a themed view only when one of them equals the theme it was initialized with, and a view with
''' none fits every theme.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public NotInheritable Class ThemeAttribute
    Inherits Attribute

    Private ReadOnly _theme As String

    Public Sub New(theme As String)
        _theme = theme
    End Sub

    Public ReadOnly Property Theme As String
        Get
            Return _theme
        End Get
    End Property

End Class
