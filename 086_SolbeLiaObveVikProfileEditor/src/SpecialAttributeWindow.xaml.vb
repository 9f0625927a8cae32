' Dialog that edits a special attribute name and custom property name pair through Info: OK
' replaces Info with a new object built from the combo box text and the text box, and Cancel sets
' Info to Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik.Profile
Imports QuaneniaSoftware.Windows.Controls.SyntaxEditor
Imports QuaneniaSoftware.Windows.Controls.SyntaxEditor.Highlighting
Partial Public Class SpecialAttributeWindow

    Private _info As SpecialAttributeInfo

    Public Property Info As SpecialAttributeInfo
        Get
            Return _info
        End Get
        Set(value As SpecialAttributeInfo)
            _info = value
        End Set
    End Property

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Any Info supplied before the dialog opens is replaced here, not changed in place.
        _info = New SpecialAttributeInfo
        _info.SwAttribute = SpecialAttributeNameComboBox.Text
        _info.CustomPropertyName = CustomPropertyNameTextBox.Text
        DialogResult = True
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Info = Nothing
        DialogResult = False
    End Sub


End Class
