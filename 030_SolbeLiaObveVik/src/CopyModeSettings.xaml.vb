' User control that holds a target folder path and keeps it in step with a text box and a folder
' browse button. The TargetFolder dependency property is the shared state. Its change callback
' writes the text box, the text box handler writes the property back, and the button assigns a
' picked folder to the property.
Imports System.Windows

Partial Public Class CopyModeSettings
    Inherits System.Windows.Controls.UserControl

#Region " TargetFolder dependency property"
    ''' <summary>
    ''' A change callback updates the text box, so a value set through binding or style also
    ''' reaches it.
    ''' </summary>
    Public Shared ReadOnly TargetFolderProperty As DependencyProperty = _
DependencyProperty.Register("TargetFolder", GetType(String), GetType(CopyModeSettings), New FrameworkPropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnTargetFolderChanged)))

    Private Shared Sub OnTargetFolderChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control As CopyModeSettings = CType(d, CopyModeSettings)
        control.TextBoxTargetFolder.Text = CType(e.NewValue, String)
    End Sub

    Public Property TargetFolder() As String
        Get
            Return GetValue(CopyModeSettings.TargetFolderProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TargetFolderProperty, value)
            Me.TextBoxTargetFolder.Text = value
        End Set
    End Property
#End Region

    Private Sub Button1_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click

        Dim path As String = String.Empty
        ' The Using block disposes the Windows Forms dialog, and cancelling it leaves the current
        ' folder unchanged.
        Using fb As New System.Windows.Forms.FolderBrowserDialog()
            Dim result As System.Windows.Forms.DialogResult = fb.ShowDialog

            If result = System.Windows.Forms.DialogResult.OK Then
                path = fb.SelectedPath

                Me.TargetFolder = path

            End If

        End Using

    End Sub

    Private Sub TextBoxTargetFolder_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        ' Cancel if we have no effective changes to handle. 

        If Me.TargetFolder = Me.TextBoxTargetFolder.Text Then
            ' Stops the round trip: setting TargetFolder writes the text box again, which raises
            ' this handler with a value that already matches.
            Return
        End If

        ' Update the target folder.
        Me.TargetFolder = Me.TextBoxTargetFolder.Text

    End Sub
End Class
