' Hosts the profile editing view and exposes the ProfileEditor it works on as the Editor
' dependency property, so XAML can bind to it; the control holds no other logic.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik

Partial Public Class ProfileEditorControl

    Inherits UserControl

    Public Shared ReadOnly EditorProperty As DependencyProperty = DependencyProperty.Register("Editor", GetType(ProfileEditor), GetType(ProfileEditorControl), New FrameworkPropertyMetadata(Nothing))

    Public Property Editor As ProfileEditor
        Get
            Return DirectCast(GetValue(EditorProperty), ProfileEditor)
        End Get
        Set(ByVal value As ProfileEditor)
            SetValue(EditorProperty, value)
        End Set
    End Property

End Class
