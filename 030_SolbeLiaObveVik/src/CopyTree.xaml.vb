' Folder picker control that mirrors its TargetFolder dependency property into a text box and into
' the CopyController of the Application in its DataContext. Changes can come from the text box,
' the browse button or bindings, and all of them land on TargetFolder. The OnPropertyChanged
' override then passes the value on to the UI and the controller. The controller is also refreshed
' when the DataContext changes, so a folder set before the context exists is not lost.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class CopyTree


    Private Sub CopyTree_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Assign the DataContext to the controller as well.
        If Me.DataContext IsNot Nothing Then
            ' Only an Application whose Controller is a CopyController receives the folder, and
            ' any other DataContext is ignored.
            Dim a As Application = TryCast(Me.DataContext, Application)

            If a IsNot Nothing Then
                Dim c As CopyController = TryCast(a.Controller, CopyController)
                If c IsNot Nothing Then
                    c.TargetFolder = Me.TargetFolder

                End If
            End If
        End If


    End Sub

#Region " TargetFolder dependency property"
    Public Shared ReadOnly TargetFolderProperty As DependencyProperty = _
DependencyProperty.Register("TargetFolder", GetType(String), GetType(CopyTree), New FrameworkPropertyMetadata(Nothing))

    Public Property TargetFolder() As String
        Get
            Return GetValue(CopyTree.TargetFolderProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TargetFolderProperty, value)

        End Set
    End Property
#End Region

#Region " OnPropertyChanged(DependencyPropertyChangedEventArgs) "
    ''' <summary>
    ''' Called when a DependencyProperty is changed.
    ''' </summary>
    ''' <param name="e">A <see cref="DependencyPropertyChangedEventArgs"/> containing the event data.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPropertyChanged(e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        Dim newStringValue As String = TryCast(e.NewValue, String)

        ' This override sees every dependency property change on the control, so it acts only on
        ' TargetFolder.
        If e.Property Is TargetFolderProperty Then

            ' Update the ui, if it has changed
            If Me.TextBoxTargetFolder.Text <> newStringValue Then
                ' Writing only on a real difference keeps TextChanged from firing needlessly, and
                ' that handler then finds the values equal and stops.
                Me.TextBoxTargetFolder.Text = newStringValue
            End If

            ' Update the DataContext, if we have one.
            If Me.DataContext IsNot Nothing Then

                Dim a As Application = TryCast(Me.DataContext, Application)

                If a IsNot Nothing Then

                    Dim c As CopyController = TryCast(a.Controller, CopyController)

                    If c IsNot Nothing Then

                        c.TargetFolder = Me.TargetFolder

                    End If
                End If
            End If
        End If
    End Sub
#End Region

    Private Sub TextBoxTargetFolder_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)

        ' Cancel if we have no effective changes to handle. 
        Dim newValue As String = Me.TextBoxTargetFolder.Text

        ' Text that already matches the property came from OnPropertyChanged, so returning here
        ' breaks the cycle between the text box and the property.
        If Me.TargetFolder = newValue Then
            Return
        End If

        ' Update the target folder.
        Me.TargetFolder = newValue


    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Dim path As String = String.Empty
        ' Cancelling the dialog leaves TargetFolder as it was. A chosen folder goes through the
        ' property and so reaches both the text box and the controller.
        Using fb As New System.Windows.Forms.FolderBrowserDialog()
            Dim result As System.Windows.Forms.DialogResult = fb.ShowDialog

            If result = System.Windows.Forms.DialogResult.OK Then
                path = fb.SelectedPath
                Me.TargetFolder = path

            End If

        End Using


    End Sub


End Class
