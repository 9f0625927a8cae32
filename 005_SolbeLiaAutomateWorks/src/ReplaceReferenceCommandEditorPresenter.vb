' Lets the user edit a ReplaceReferenceCommand through three path properties, each backed directly
' by the wrapped command and each paired with its own file-browse command. Before a dialog opens,
' its Executing handler seeds the starting folder and file from the stored value, resolved to an
' absolute path by the current link mode. After the dialog closes with OK, the Executed handler
' passes the chosen file through the same mode's GetRelativePath and assigns it through the
' property setter, which raises PropertyChanged. UpdateCommand then folds two of the paths into
' the command's RawValue before deferring to the base.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application

Public Class ReplaceReferenceCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of ReplaceReferenceCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)

        Dim assemblyFilter As New Text.StringBuilder
        ' Windows Forms filter syntax alternates description and pattern, separated by "|", so
        ' every Append but the last ends in "|" to open the next pair; the first pair, covering
        ' all three model types, is the default selection.
        assemblyFilter.Append("SolidWorks models (*.sldprt;*.sldasm;*.slddrw)|*.sldprt;*.sldasm;*.slddrw|")
        assemblyFilter.Append("Assemblies (*.sldasm)|*.sldasm|")
        assemblyFilter.Append("Drawings (*.slddrw)|*.slddrw|")
        assemblyFilter.Append("Parts (*.sldprt)|*.sldprt|")
        assemblyFilter.Append("All files (*.*)|*.*")

        ' The three dialogs share one filter string but are separate instances, so each holds its
        ' own selected file and initial directory.
        _browseReferencingDocumentCommand = New BrowseForFileCommand(commandPresenter.ServiceContainer, String.Empty, assemblyFilter.ToString, True, False)
        _browseReferencedDocumentCommand = New BrowseForFileCommand(commandPresenter.ServiceContainer, String.Empty, assemblyFilter.ToString, True, False)
        _browseNewReferenceCommand = New BrowseForFileCommand(commandPresenter.ServiceContainer, String.Empty, assemblyFilter.ToString, True, False)
    End Sub


#Region " Properties "
    ''' <summary>
    ''' Reads and writes straight through to the command with no local copy; the setter raises
    ''' PropertyChanged on every assignment, even an unchanged value.
    ''' </summary>
    Public Property ReferencingDocument As String
        Get
            Return Me.Command.ReferencingDocument
        End Get
        Set(value As String)
            Me.Command.ReferencingDocument = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("ReferencingDocument"))
        End Set
    End Property

    Public Property ReferencedDocument As String
        Get
            Return Me.Command.ReferencedDocument
        End Get
        Set(value As String)
            Me.Command.ReferencedDocument = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("ReferencedDocument"))
        End Set
    End Property

    Public Property NewReference As String
        Get
            Return Me.Command.NewReference
        End Get
        Set(value As String)
            Me.Command.NewReference = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("NewReference"))
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to this field's Executing and Executed
    ''' events.
    ''' </summary>
    Private WithEvents _browseReferencingDocumentCommand As FileDialogCommand
    Public ReadOnly Property BrowseReferencingDocumentCommand As FileDialogCommand
        Get
            Return Me._browseReferencingDocumentCommand
        End Get
    End Property

    Private WithEvents _browseReferencedDocumentCommand As FileDialogCommand
    Public ReadOnly Property BrowseReferencedDocumentCommand As FileDialogCommand
        Get
            Return Me._browseReferencedDocumentCommand
        End Get
    End Property

    Private WithEvents _browseNewReferenceCommand As FileDialogCommand
    Public ReadOnly Property BrowseNewReferenceCommand As FileDialogCommand
        Get
            Return Me._browseNewReferenceCommand
        End Get
    End Property

#End Region

#Region " Command Handlers "
    Private Sub _browseReferencingDocumentCommand_Executed(sender As Object, e As EventArgs) Handles _browseReferencingDocumentCommand.Executed
        ' Only an OK result updates the property; cancelling keeps the stored path. The cast
        ' throws if Executed supplies another kind of event arguments.
        If CType(e, DialogResultEventArgs).Result = Windows.Forms.DialogResult.OK Then
            Me.ReferencingDocument = Me.CommandPresenter.LinkModePresenter.Mode.GetRelativePath(Me._browseReferencingDocumentCommand.SelectedFileName)
        End If
    End Sub

    Private Sub _browseReferencingDocumentCommand_Executing(sender As Object, e As EventArgs) Handles _browseReferencingDocumentCommand.Executing
        ' With no stored path the dialog starts at the link mode's root directory; otherwise the
        ' stored path is made absolute and preselected, and the dialog opens in its folder.
        ' SelectedFileName must be set first because InitialDirectory is derived from it.
        If String.IsNullOrEmpty(Me.ReferencingDocument) Then
            Me._browseReferencingDocumentCommand.InitialDirectory = Me.CommandPresenter.LinkModePresenter.Mode.RootDirectoryName
        Else
            Me._browseReferencingDocumentCommand.SelectedFileName = Me.CommandPresenter.LinkModePresenter.Mode.GetAbsolutePath(Me.ReferencingDocument)
            Me._browseReferencingDocumentCommand.InitialDirectory = System.IO.Path.GetDirectoryName(Me._browseReferencingDocumentCommand.SelectedFileName)
        End If
    End Sub

    Private Sub _browseReferencedDocumentCommand_Executed(sender As Object, e As EventArgs) Handles _browseReferencedDocumentCommand.Executed
        If CType(e, DialogResultEventArgs).Result = Windows.Forms.DialogResult.OK Then
            Me.ReferencedDocument = Me.CommandPresenter.LinkModePresenter.Mode.GetRelativePath(Me._browseReferencedDocumentCommand.SelectedFileName)
        End If
    End Sub

    Private Sub _browseReferencedDocumentCommand_Executing(sender As Object, e As EventArgs) Handles _browseReferencedDocumentCommand.Executing
        If String.IsNullOrEmpty(Me.ReferencedDocument) Then
            Me._browseReferencedDocumentCommand.InitialDirectory = Me.CommandPresenter.LinkModePresenter.Mode.RootDirectoryName
        Else
            Me._browseReferencedDocumentCommand.SelectedFileName = Me.CommandPresenter.LinkModePresenter.Mode.GetAbsolutePath(Me.ReferencedDocument)
            Me._browseReferencedDocumentCommand.InitialDirectory = System.IO.Path.GetDirectoryName(Me._browseReferencedDocumentCommand.SelectedFileName)
        End If
    End Sub
    Private Sub _browseNewReferenceCommand_Executed(sender As Object, e As EventArgs) Handles _browseNewReferenceCommand.Executed
        If CType(e, DialogResultEventArgs).Result = Windows.Forms.DialogResult.OK Then
            Me.NewReference = Me.CommandPresenter.LinkModePresenter.Mode.GetRelativePath(Me._browseNewReferenceCommand.SelectedFileName)
        End If
    End Sub

    Private Sub _browseNewReferenceCommand_Executing(sender As Object, e As EventArgs) Handles _browseNewReferenceCommand.Executing
        If String.IsNullOrEmpty(Me.NewReference) Then
            Me._browseNewReferenceCommand.InitialDirectory = Me.CommandPresenter.LinkModePresenter.Mode.RootDirectoryName
        Else
            Me._browseNewReferenceCommand.SelectedFileName = Me.CommandPresenter.LinkModePresenter.Mode.GetAbsolutePath(Me.NewReference)
            Me._browseNewReferenceCommand.InitialDirectory = System.IO.Path.GetDirectoryName(Me._browseNewReferenceCommand.SelectedFileName)
        End If
    End Sub


#End Region


    Protected Overrides Sub UpdateCommand()
        ' RawValue is rebuilt only when both the referenced document and the new reference are
        ' set, e.g. "a.sldprt" and "b.sldprt" give "a.sldprt;b.sldprt"; if either is empty the
        ' previous RawValue stays. ReferencingDocument is not part of it, and the base
        ' UpdateCommand runs in every case.
        If Not String.IsNullOrEmpty(Me.ReferencedDocument) AndAlso Not String.IsNullOrEmpty(Me.NewReference) Then
            Me.Command.RawValue = Me.ReferencedDocument & ";" & Me.NewReference
        End If
        MyBase.UpdateCommand()
    End Sub

#Region "IDisposible Implementation"
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
#End Region
End Class
