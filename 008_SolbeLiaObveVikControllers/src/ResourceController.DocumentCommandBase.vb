' Implements the document commands: Open, Save As and Save As Copy. These track the active
' document through the shared ActiveDocumentService. The save commands share a single flow that
' proposes a file name and folder from the profile, shows a save dialog, saves through an
' overridable SaveDocumentAs, and can also save a drawing next to the model so that it points at
' the new model file. The save commands are enabled only while no uncommitted changes exist, which
' is the opposite of Apply and Cancel. After any confirmed save, the controller's selection and
' document list are emptied.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Wpf.Icons

Partial Public Class ResourceController

#Region "Document Commands"

#Region "DocumentCommandBase Class"
  ''' <summary>
  ''' Base for commands that act on the active document. The service reference exists only between
  ''' AddHandlers and RemoveHandlers.
  ''' </summary>
  Public Class DocumentCommandBase
    Inherits ResourceControllerCommand

#Region "Constructors"

    Protected Sub New(ByVal controller As ResourceController, ByVal name As String, ByVal toolTip As String, ByVal icon As Windows.UIElement)
      MyBase.New(controller, name, toolTip, icon)
    End Sub

    ''' <summary>
    ''' Read fresh from the profile's "General" section on every access, so profile edits take
    ''' effect without restarting the command.
    ''' </summary>
    Protected ReadOnly Property ProjectRootDirectory As String
      Get
        Return Controller.ResourceContainer.Profile.Settings.Sections("General").Settings("ProjectRootDirectory").Value
      End Get
    End Property

#End Region

#Region "AddHandlers Method"

    ''' <summary>
    ''' Fetches the active document service when the command is wired. DoExecute in subclasses
    ''' depends on this reference being set.
    ''' </summary>
    Protected Overrides Sub AddHandlers()
      MyBase.AddHandlers()
      _activeDocumentService = Controller.ResourceContainer.Resources("ActiveDocumentService")
      AddHandler _activeDocumentService.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
    End Sub

#End Region

#Region "RemoveHandlers Method"

    ''' <summary>
    ''' Unsubscribes and clears the service reference. After this, ActiveDocumentService returns
    ''' Nothing until AddHandlers runs again.
    ''' </summary>
    Protected Overrides Sub RemoveHandlers()
      MyBase.RemoveHandlers()
      RemoveHandler _activeDocumentService.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
      _activeDocumentService = Nothing
    End Sub

#End Region

#Region "ActiveDocumentService"

    Private _activeDocumentService As Interfaces.IActiveDocumentService
    Protected ReadOnly Property ActiveDocumentService() As Interfaces.IActiveDocumentService
      Get
        Return _activeDocumentService
      End Get
    End Property

    Private Sub ActiveDocumentChangedHandler(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
#End Region
  End Class
#End Region

#Region "SaveDocumentAsCommandBase"
  ''' <summary>
  ''' Holds the whole save flow. Subclasses decide only how the actual save is done.
  ''' </summary>
  Public MustInherit Class SaveDocumentAsCommandBase
    Inherits DocumentCommandBase

#Region "Constructors"

    Protected Sub New(ByVal controller As ResourceController, ByVal name As String, ByVal toolTip As String, ByVal icon As Windows.UIElement)
      MyBase.New(controller, name, toolTip, icon)
      CanExecute = True
    End Sub

    ''' <summary>
    ''' Returns True when the document was written to fileName. The same variant is used for the
    ''' model and for its companion drawing.
    ''' </summary>
    Protected MustOverride Function SaveDocumentAs(ByVal doc As Cad.Document, ByVal fileName As String) As Boolean

    ''' <summary>
    ''' Calls DoExecute directly, so the dialog opens whatever the current CanExecute value is.
    ''' OpenSaveAsDialog on the controller uses this.
    ''' </summary>
    Friend Sub Execute()
      DoExecute(Nothing)
    End Sub

#End Region

#Region "Handlers"


#Region "AddHandlers Method"

    Protected Overrides Sub AddHandlers()
      MyBase.AddHandlers()
      Dim docs As Cad.DocumentCollection = Controller.ResourceContainer.Resources("Documents")
      If docs IsNot Nothing Then
        AddHandler docs.UncommittedChanges.CollectionChanged, AddressOf UncommittedChangesChangedHandler
      End If
    End Sub

#End Region

#Region "RemoveHandlers Method"
    Protected Overrides Sub RemoveHandlers()
      MyBase.RemoveHandlers()
      Dim docs As Cad.DocumentCollection = Controller.ResourceContainer.Resources("Documents")
      If docs IsNot Nothing Then
        RemoveHandler docs.UncommittedChanges.CollectionChanged, AddressOf UncommittedChangesChangedHandler
      End If
    End Sub
#End Region

#End Region

#Region "DoExecute"

    ''' <summary>
    ''' Steps: resolve the active document, build a proposed name, choose a dialog filter and a
    ''' starting folder, save, optionally save the matching drawing, then reset the controller's
    ''' state.
    ''' </summary>
    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      ' Without the service or the container, the command does nothing and shows no message.
      If Controller IsNot Nothing AndAlso Controller.ResourceContainer IsNot Nothing AndAlso ActiveDocumentService IsNot Nothing Then
        Dim docCol As Cad.DocumentCollection = Controller.ResourceContainer.Resources("Documents")
        Dim activeDocName As String = ActiveDocumentService.ActiveDocumentName
        If String.IsNullOrEmpty(activeDocName) Then
          MessageBox.Show("No documents currently open.")
          Exit Sub
        End If
        Dim doc As Cad.Document = docCol(activeDocName)
        If doc IsNot Nothing Then
          ' A null or empty proposal means automatic naming is off or unavailable. In that case
          ' the active file's own name is used, or the raw document name when no such file exists
          ' on disk.
          Dim proposedFileName As String = Controller.GetProposedFileName(activeDocName)
          If String.IsNullOrEmpty(proposedFileName) Then
            If IO.File.Exists(activeDocName) Then
              proposedFileName = IO.Path.GetFileName(activeDocName)
            Else
              proposedFileName = activeDocName
            End If
          End If

          ' Unsaved drawings carry a sheet suffix in their name. For example, a proposal of
          ' "Bracket - Sheet1.slddrw" splits into "Bracket" and ".slddrw" and is rejoined as
          ' "Bracket.slddrw".
          If doc.Type = Interfaces.DocumentType.Drawing AndAlso Not IO.Path.IsPathRooted(activeDocName) _
            AndAlso IO.Path.GetFileNameWithoutExtension(proposedFileName).EndsWith(" - Sheet1") Then
            proposedFileName = String.Concat(proposedFileName.Split(New String() {" - Sheet1"}, StringSplitOptions.None))
          End If
          Using fd As New System.Windows.Forms.SaveFileDialog
            fd.FileName = proposedFileName
            Dim extension As String = IO.Path.GetExtension(proposedFileName)
            ' Only part, assembly and drawing extensions get a filter. Any other extension leaves
            ' the dialog's default filter in place.
            Select Case extension.ToUpper()
              Case ".SLDPRT"
                fd.Filter = "Part (*.sldprt)|*.sldprt"
              Case ".SLDASM"
                fd.Filter = "Assembly (*.sldasm)|*.sldasm"
              Case ".SLDDRW"
                fd.Filter = "Drawing (*.slddrw)|*.slddrw"
            End Select

            ' The proposed subfolder is placed under the project root. It is created on disk
            ' before the dialog opens, so the dialog can start inside it.
            Dim targetDirectoryName As String = Controller.GetProposedDirectoryName(activeDocName)
            If Not String.IsNullOrEmpty(ProjectRootDirectory) AndAlso IO.Directory.Exists(ProjectRootDirectory) Then
              Dim ds As Char = IO.Path.DirectorySeparatorChar

              ' For example, a root of "C:\Proj" and a subfolder of "Parts" join as
              ' "C:\Proj\Parts". A root that already ends with a separator is not given a second
              ' one. An empty subfolder leaves the root itself as the target.
              If Not ProjectRootDirectory.EndsWith(ds) Then
                targetDirectoryName = ProjectRootDirectory & ds & targetDirectoryName
              Else
                targetDirectoryName = ProjectRootDirectory & targetDirectoryName
              End If

              If Not IO.Directory.Exists(targetDirectoryName) Then
                IO.Directory.CreateDirectory(targetDirectoryName)
              End If
            Else
              targetDirectoryName = String.Empty
            End If

            ' Without a usable project root, the dialog starts in the document's current folder.
            ' That folder is used only if the file exists and the folder is not under the temp
            ' path.
            If Not String.IsNullOrEmpty(targetDirectoryName) Then
              fd.InitialDirectory = targetDirectoryName
            Else
              Dim existingDirectoryName As String = IO.Path.GetDirectoryName(activeDocName)
              If Not String.IsNullOrEmpty(existingDirectoryName) AndAlso Not existingDirectoryName.StartsWith(System.IO.Path.GetTempPath()) AndAlso IO.File.Exists(activeDocName) Then
                fd.InitialDirectory = existingDirectoryName
              End If
            End If

            ' Cancelling the dialog leaves the selection and the documents untouched.
            If fd.ShowDialog() = Forms.DialogResult.OK Then
              Dim isDocumentSavedAs As Boolean = False
              isDocumentSavedAs = SaveDocumentAs(doc, fd.FileName)

              ' Only parts and assemblies that came from an existing file and were saved
              ' successfully get a search for a drawing to carry along.
              If doc.Type = Interfaces.DocumentType.Part Or doc.Type = Interfaces.DocumentType.Assembly Then
                If isDocumentSavedAs Then ' Save Drawing Automatically
                  If IO.File.Exists(activeDocName) Then
                    SaveDrawing(activeDocName, fd.FileName)
                  End If
                End If
              End If
              ' Runs after every confirmed dialog, whether or not the save succeeded, so the
              ' documents are loaded again from scratch afterwards.
              Controller.ClearSelectedItems()
              Controller.ClearDocuments()
            End If
          End Using
        End If
      End If

    End Sub

    ''' <summary>
    ''' Looks for a drawing in the original model's folder whose base name matches, ignoring case.
    ''' For example, with "C:\A\Bracket.sldprt" saved as "D:\B\Bracket2.sldprt", it finds
    ''' "C:\A\Bracket.SLDDRW" and proposes "D:\B\Bracket2.SLDDRW". After the user confirms, the
    ''' drawing is saved there and repointed from the old model file to the new one. The result is
    ''' False when no drawing is found, the user declines, or the fallback copy fails.
    ''' </summary>
    Private Function SaveDrawing(ByVal originalFileName As String, ByVal newFileName As String) As Boolean
      Trace.WriteLine("Searching for a drawing with the same name...")
      Dim dirInfo As New IO.DirectoryInfo(IO.Path.GetDirectoryName(IO.Path.GetFullPath(originalFileName)))
      Dim dirFiles As IO.FileInfo() = dirInfo.GetFiles()
      Dim selectedFiles As New List(Of IO.FileInfo)
      For Each dirFile As IO.FileInfo In dirFiles
        If dirFile.Extension.ToUpper() = ".SLDDRW" AndAlso
        IO.Path.GetFileNameWithoutExtension(dirFile.FullName).Equals(IO.Path.GetFileNameWithoutExtension(originalFileName), StringComparison.CurrentCultureIgnoreCase) Then
          selectedFiles.Add(dirFile)
        End If
      Next
      Dim result As Boolean = False
      If selectedFiles.Count > 0 Then
        ' When more than one file matches, only the first one in the directory listing is used.
        Dim drawingFileName As String = selectedFiles.First.FullName
        Trace.WriteLine("Found drawing: " & drawingFileName)
        Dim newDrawingFileName As String = IO.Path.GetDirectoryName(newFileName) & IO.Path.DirectorySeparatorChar & IO.Path.GetFileNameWithoutExtension(newFileName) & ".SLDDRW"
        Dim queryMessage As String = "Save referencing drawing " & drawingFileName & " as " & newDrawingFileName & "?"
        Dim answer As MessageBoxResult = MessageBox.Show(queryMessage, "Save drawing?", MessageBoxButton.YesNo)
        ' Any answer other than Yes leaves the drawing alone.
        If answer <> MessageBoxResult.Yes Then
          Return False
        End If
        Dim docCol As Cad.DocumentCollection = Controller.ResourceContainer.Resources("Documents")
        Dim doc As Cad.Document = docCol(drawingFileName)
        result = SaveDocumentAs(doc, newDrawingFileName)
        If Not result Then
          ' File.Copy does not overwrite, so an existing file at the new drawing path sends
          ' control to the Catch block.
          Try
            ' Could not save
            ' As a last resort we copy the drawing file and rename the corresponding document.
            IO.File.Copy(drawingFileName, newDrawingFileName)
            ' Clears attributes such as read-only that the copy took over from the source, so the
            ' copied drawing can be edited.
            IO.File.SetAttributes(newDrawingFileName, IO.FileAttributes.Normal)
            doc = docCol(newDrawingFileName)
          Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
            Return False
          End Try
        Else
          ' Looked up by the new path, so a saved copy is edited and not the original.
          doc = docCol(newDrawingFileName)
        End If
        ' The function's final result comes from this repointing, even when the save itself fell
        ' back to a copy.
        result = doc.ReplaceReferencedDocument(originalFileName, newFileName)
      End If
      Return result
    End Function

#End Region

#Region "UncommittedChangesChangedHandler"

    ''' <summary>
    ''' Last pending-change count seen by the save commands. It is kept apart from the count in
    ''' ApplyCancelCommandBase.
    ''' </summary>
    Private _currentUncommittedChangesCount As Integer = 0

    Private Sub UncommittedChangesChangedHandler(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
      Dim docs As Cad.DocumentCollection = Controller.ResourceContainer.Resources("Documents")
      If docs Is Nothing Then
        CanExecute = False
        Exit Sub

      End If
      Dim uncommitedChangesCount As Integer = docs.UncommittedChanges.Count()
      If uncommitedChangesCount = _currentUncommittedChangesCount Then
        Exit Sub
      End If
      _currentUncommittedChangesCount = uncommitedChangesCount
      ' Saving is allowed only when nothing is pending. For example, counts of 0, then 1, then 0
      ' give enabled, disabled, enabled. A missing "Documents" resource disables the command.
      CanExecute = _currentUncommittedChangesCount = 0

    End Sub

#End Region

  End Class
#End Region

#Region "SaveDocumentAsCommand"
  Public Class SaveDocumentAsCommand
    Inherits SaveDocumentAsCommandBase

#Region "Constructors"

    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Save As...", "Save Document As...", New SaveIcon())
      Me.CanExecute = True
    End Sub

#End Region

#Region "SaveDocumentAs"

    ''' <summary>
    ''' Reports success with the Boolean that the document's SaveAs returns.
    ''' </summary>
    Protected Overrides Function SaveDocumentAs(ByVal doc As Cad.Document, ByVal fileName As String) As Boolean
      Return doc.SaveAs(fileName)
    End Function

#End Region

  End Class
#End Region

#Region "SaveDocumentAsCopyCommand"
  Public Class SaveDocumentAsCopyCommand
    Inherits SaveDocumentAsCommandBase

#Region "Constructors"

    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Save As Copy...", "Save Document As Copy...", New SaveAsCopyIcon())
      Me.CanExecute = True
    End Sub

#End Region

#Region "SaveDocumentAs"
    Protected Overrides Function SaveDocumentAs(ByVal doc As Cad.Document, ByVal fileName As String) As Boolean
      ' Any non-Nothing result of SaveAsCopy counts as success.
      Return doc.SaveAsCopy(fileName) IsNot Nothing
    End Function

#End Region

  End Class
#End Region

#Region "OpenDocumentCommand"
  Public Class OpenDocumentCommand
    Inherits DocumentCommandBase

#Region "Constructors"

    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Open...", "Open Document...", New BrowseDocumentIcon())
      Me.CanExecute = True
    End Sub

#End Region

#Region "DoExecute"

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      ' Gets the document operation service from the shared ServiceContainer and opens its dialog
      ' at the project root, which may be an empty string.
      Dim servCont As Interfaces.ServiceContainer = Controller.ResourceContainer.Resources("ServiceContainer")
      Dim docService As Interfaces.IDocumentOperationService = servCont.GetService(GetType(Interfaces.IDocumentOperationService))
      docService.ShowOpenDialog(Me.ProjectRootDirectory)
    End Sub

#End Region

  End Class
#End Region

#End Region

End Class
