' Controller that lets the user pick a VBScript file and run it as an export of the selected
' component. BrowseForExportScript shows the dialog and records the chosen file in the
' RecentlyUsedExportScripts stack. It then calls ExecuteExportComponent, which starts a
' ScriptHostExportProcessor with the resource container and the selected component.
' CanBrowseForExportScript allows this only while a component is selected.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Settings
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.ObveVik.Mode

Public Class ExportController
    Inherits DocumentManagerController

    Friend Sub New(container As ResourceContainer, modeId As String)
        MyBase.New(container, modeId)
    End Sub

    Public Sub BrowseForExportScript(parameter As Object)

        Dim processor As System.IO.FileInfo

        Dim openDialog As System.Windows.Forms.OpenFileDialog
        openDialog = New System.Windows.Forms.OpenFileDialog()
        openDialog.Filter = "VBScript files (*.vbs)|*.vbs"

        ' The fallback start folder is the folder of this assembly, and the most recent script's
        ' folder takes precedence when the stack is not empty.
        Dim initialDirectory As String = IO.Path.GetDirectoryName(Me.GetType.Assembly.Location)


        'Try to set the initial directory to the last used path.
        Dim lastUsedExportScripts As SolbeLia.Library.FileInfoStack = CType(Me.ResourceContainer.Resources("RecentlyUsedExportScripts"), Library.FileInfoStack)
        If lastUsedExportScripts.Count > 0 Then
            initialDirectory = lastUsedExportScripts.First.DirectoryName
        End If
        openDialog.InitialDirectory = initialDirectory

        If openDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            processor = New System.IO.FileInfo(openDialog.FileName)

            'Push the script onto the serialized stack in the Settings
            lastUsedExportScripts.Push(processor)

            ExecuteExportComponent(processor.FullName)

        End If
        openDialog.Dispose()

    End Sub

    Public Function CanBrowseForExportScript(parameter As Object) As Boolean
        Return Me.SelectedComponent IsNot Nothing

    End Function


    Private Sub ExecuteExportComponent(parameter As Object)

        Trace.WriteLine(String.Format("Exporting component {0} using {1}", Me.SelectedComponent, parameter))
        Trace.Indent()

        ' Failures are shown in a message box instead of propagating, and the Finally block keeps
        ' the trace indentation balanced.
        Try

            ' Create a specific processor, the easy way
            Dim processor As Cad.ScriptHostExportProcessor
            processor = New Cad.ScriptHostExportProcessor()

            ' Export the component
            processor.Start(Me.ResourceContainer, Me.SelectedComponent)

        Catch ex As Exception

            MsgBox(String.Format("Failed to export component: {0}", ex.Message))
        Finally
            Trace.Unindent()

        End Try
    End Sub

End Class
