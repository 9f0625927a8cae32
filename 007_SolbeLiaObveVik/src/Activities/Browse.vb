' Workflow activities that show Windows Forms folder and file dialogs, write the user's choice to
' output arguments and can run a child delegate before they complete. Each Execute first returns
' at once if the ObveVik-wide cancellation flag is set. It then runs the base Execute and, when
' IsEnabled evaluates False, completes without showing any dialog. Otherwise it shows the dialog
' modally and puts the selected path and the cancel flag into a dictionary. It then either
' schedules DialogClosed with those values and completes in its callback, or completes at once.
' BrowseForFileActivity gives open and save dialogs this same flow, and its subclasses only choose
' which dialog to construct.
Imports System
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.RoutineExecution

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("File IO")>
    Public Class BrowseForDirectory
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Gets or sets initial directory 
        ''' </summary>
        <Category("Input")>
        <Description("Initial directory name to show. Optional.")>
        Public Property ProposedDirectoryName As InArgument(Of String)

        ''' <summary>
        ''' Gets or sets result
        ''' </summary>
        <Category("Output")>
        <Description("Returns directory name selected by user.")>
        Public Property Result As OutArgument(Of String)

        <Category("Output")>
        <Description("Returns True if user closed the dialog using Cancel button.")>
        Public Property WasCancelled As OutArgument(Of Boolean)

        ''' <summary>
        ''' Optional child that runs after the dialog closes. Execute fills its SelectedPath and
        ''' WasCancelled arguments from a dictionary, so the dictionary keys must match these
        ''' property names.
        ''' </summary>
        <Browsable(False)>
        Public Property DialogClosed As FolderDialogClosedDelegate

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            ' When the ObveVik is cancelled, Execute returns without calling OnCompleted, so no
            ' dialog appears and no outputs are written.
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            ' This is checked in addition to the ObveVik-wide flag above.
            If Me.IsCancellationRequested(context) Then
                Return
            End If

            MyBase.Execute(context)

            ' A disabled activity still completes normally and leaves Result and WasCancelled
            ' unwritten.
            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            Dim currentPath = Me.ProposedDirectoryName.Get(context)

            Using dialog As New FolderBrowserDialog
                dialog.ShowNewFolderButton = True
                ' Preselects the proposed directory so the dialog opens there.
                dialog.SelectedPath = currentPath

                Dim p = New Dictionary(Of String, Object)

                ' Result is written only on OK, so after a cancel its target is not assigned. In
                ' that case the dictionary carries an empty path instead.
                If dialog.ShowDialog = DialogResult.OK Then
                    Result.Set(context, dialog.SelectedPath)
                    p("SelectedPath") = dialog.SelectedPath
                    p("WasCancelled") = False
                Else
                    p("SelectedPath") = String.Empty
                    p("WasCancelled") = True
                End If

                ' WasCancelled is optional. When it is unbound, the flag exists only in the
                ' dictionary passed to DialogClosed.
                If Me.WasCancelled IsNot Nothing Then Me.WasCancelled.Set(context, CBool(p("WasCancelled")))

                ' ScheduleDelegate only queues the child, which runs after Execute returns. The
                ' dictionary already holds the path and flag values, so disposing the dialog at
                ' the end of the Using block does not affect the handler. Completion is deferred
                ' to OnCompleted through the callback.
                If Me.DialogClosed IsNot Nothing AndAlso Me.DialogClosed.Handler IsNot Nothing Then
                    context.ScheduleDelegate(Me.DialogClosed, p, AddressOf Me.OnCompleted)
                Else
                    Me.OnCompleted(context)
                End If
            End Using

        End Sub

    End Class

    ''' <summary>
    ''' Delegate for a child that runs after a dialog closes. Its argument names match the keys
    ''' SelectedPath and WasCancelled that the browse activities put in their dictionaries.
    ''' </summary>
    Public Class FolderDialogClosedDelegate
        Inherits ActivityDelegate

        Public Property SelectedPath As DelegateInArgument(Of String)

        Public Property WasCancelled As DelegateInArgument(Of Boolean)

    End Class

    ''' <summary>
    ''' Shared execution for open and save file dialogs. Subclasses supply the dialog object, and
    ''' this class applies the input arguments, shows the dialog and reports the outcome in the same
    ''' way as BrowseForDirectory.
    ''' </summary>
    Public MustInherit Class BrowseForFileActivity
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Defaults to a literal True. ShowSaveFileDialog replaces it with False in its
        ''' constructor.
        ''' </summary>
        <Category("Behavior")>
        <Description("If set to True, forces the dialog to verify the file actually exists.")>
        Public Property CheckFileExists As InArgument(Of Boolean) = New Literal(Of Boolean)(True)

        <Category("Behavior")>
        <Description("If set to True, forces the dialog to verify the target directory actually exists.")>
        Public Property CheckPathExists As InArgument(Of Boolean) = New Literal(Of Boolean)(True)

        ''' <summary>
        ''' Gets or sets initial filename.
        ''' </summary>
        <Category("Input")>
        <Description("Defines the proposed filename.")>
        Public Property ProposedFileName As InArgument(Of String)

        ''' <summary>
        ''' Gets or sets initial directory.
        ''' </summary>
        <Category("Input")>
        <Description("Defines the initial directory in which the dialog will open.")>
        Public Property InitialDirectory As InArgument(Of String)

        ''' <summary>
        ''' Gets or sets filename filter.
        ''' </summary>
        <Category("Input")>
        <Description("Defines the content of the filter dropdown in the dialog.")>
        Public Property Filter As InArgument(Of String)

        ''' <summary>
        ''' Gets or sets user-selected filename.
        ''' </summary>
        <Category("Output")>
        <Description("Returns the selected filename.")>
        Public Property Result As OutArgument(Of String)

        <Category("Output")>
        <Description("Returns True if the dialog was closed using Cancel button.")>
        Public Property WasCancelled As OutArgument(Of Boolean)

        <Browsable(False)>
        Public Property DialogClosed As FolderDialogClosedDelegate

        ''' <summary>
        ''' Called once per enabled execution inside a Using block, so the caller disposes the
        ''' returned dialog. Execute assigns the proposed file name afterwards, so overrides only
        ''' need to construct the dialog.
        ''' </summary>
        Protected MustOverride Function CreateDialog(proposedFileName As String) As FileDialog

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            Dim fileName = Me.ProposedFileName.Get(context)

            Using dialog = Me.CreateDialog(fileName)

                ' A save dialog defaults this to False, so new file names are accepted.
                dialog.CheckFileExists = Me.CheckFileExists.Get(context)
                dialog.CheckPathExists = Me.CheckPathExists.Get(context)
                ' Filter takes the standard FileDialog format of description and pattern pairs
                ' separated by pipes, for example "Text|*.txt|All|*.*".
                dialog.InitialDirectory = Me.InitialDirectory.Get(context)
                dialog.FileName = fileName
                dialog.Filter = Me.Filter.Get(context)

                ' Blocks until the user closes the modal dialog. Any result other than OK, not
                ' only Cancel, is reported as cancelled.
                Dim dialogOutcome = dialog.ShowDialog
                Dim p = New Dictionary(Of String, Object)

                If dialogOutcome = DialogResult.OK Then
                    ' FileName is read back from the dialog instead of reusing the proposed name,
                    ' because the user may have typed or picked another file.
                    Result.Set(context, dialog.FileName)
                    p("SelectedPath") = dialog.FileName
                    p("WasCancelled") = False
                Else
                    p("SelectedPath") = String.Empty
                    p("WasCancelled") = True
                End If

                If Me.WasCancelled IsNot Nothing Then Me.WasCancelled.Set(context, CBool(p("WasCancelled")))

                If Me.DialogClosed IsNot Nothing AndAlso Me.DialogClosed.Handler IsNot Nothing Then
                    ' The key names are the same as for directories, so the handler reads the
                    ' chosen file name through its SelectedPath argument.
                    context.ScheduleDelegate(Me.DialogClosed, p, AddressOf Me.OnCompleted)
                Else
                    Me.OnCompleted(context)
                End If
            End Using

        End Sub

    End Class

    <ActivityGroup("File IO")>
    <ToolboxBitmap(GetType(ShowOpenFileDialog), "Folder_32x32.png")>
    Public Class ShowOpenFileDialog
        Inherits BrowseForFileActivity

        ''' <summary>
        ''' Keeps the base CheckFileExists default of True, so only existing files can be confirmed
        ''' unless the workflow supplies another value.
        ''' </summary>
        Protected Overrides Function CreateDialog(proposedFileName As String) As FileDialog
            Return New OpenFileDialog
        End Function
    End Class

    <ActivityGroup("File IO")>
    <ToolboxBitmap(GetType(ShowOpenFileDialog), "Folder_32x32.png")>
    Public Class ShowSaveFileDialog
        Inherits BrowseForFileActivity

        Public Sub New()
            ' Runs after the base property initializer has set True and replaces it, so the save
            ' dialog accepts names of files that do not exist yet. A workflow can still assign its
            ' own argument afterwards.
            Me.CheckFileExists = New Literal(Of Boolean)(False)
        End Sub

        Protected Overrides Function CreateDialog(proposedFileName As String) As FileDialog
            Return New SaveFileDialog
        End Function
    End Class

    Public Class FileDialogClosedDelegate
        Inherits ActivityDelegate

        Public Property SelectedFileName As DelegateInArgument(Of String)

        Public Property WasCancelled As DelegateInArgument(Of Boolean)

    End Class
End Namespace
