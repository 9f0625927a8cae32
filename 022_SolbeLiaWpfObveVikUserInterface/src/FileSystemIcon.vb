''' <summary>
''' The icon of a file or folder, named by <see cref="FileName"/>.
''' </summary>
Public Class FileSystemIcon
    Inherits Control

    Public Shared ReadOnly FileNameProperty As DependencyProperty =
        DependencyProperty.Register("FileName", GetType(String), GetType(FileSystemIcon))

    Public Property FileName As String
        Get
            Return CStr(GetValue(FileNameProperty))
        End Get
        Set(value As String)
            SetValue(FileNameProperty, value)
        End Set
    End Property

End Class
