' Drives the Apply, Cancel and Close buttons that end an editing session over the shared
' "Documents" collection. The common base class watches that collection's UncommittedChanges list
' and enables a command only while at least one change is pending. Apply may first run the
' script's Properties_OK method, which can block the commit. It then writes any special
' attributes, commits number generators and document changes, and rebuilds the active model if
' materials changed. Cancel and Close roll back the number generators and discard the changes;
' only Cancel also runs a script hook and then commits.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Collections.Specialized
Imports System.Windows

Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Scripting
Imports SolbeLia.Wpf.Icons

Partial Public Class ResourceController

  ''' <summary>
  ''' Base class for the three commands. It gets its enabled state from the pending-change count and
  ''' not from the active document. AddHandlers and RemoveHandlers must stay paired so that every
  ''' subscription made here is later undone.
  ''' </summary>
  Public Class ApplyCancelCommandBase
    Inherits ResourceControllerCommand

#Region "Constructors"

    Friend Sub New(ByVal controller As ResourceController, ByVal name As String, ByVal toolTip As String, ByVal icon As UIElement)
      MyBase.New(controller, name, toolTip, icon)
    End Sub

#End Region

#Region "Properties"

#Region "CanExecute"
#End Region

#Region "ActiveDocument"

    Private _activeDocument As Cad.Document

#End Region

#Region "ActiveDocumentService"

    Private _activeDocumentService As Interfaces.IActiveDocumentService

#End Region

#End Region

#Region "Handlers"

#Region "AddHandlers Method"

    ''' <summary>
    ''' Looks up the same "Documents" resource that RemoveHandlers uses to unsubscribe. If that
    ''' resource is absent, no change tracking is wired and CanExecute stays at its inherited value.
    ''' </summary>
    Protected Overrides Sub AddHandlers()
      MyBase.AddHandlers()
      Dim docs As Cad.DocumentCollection = Controller.ResourceContainer.Resources("Documents")
      If docs IsNot Nothing Then
        AddHandler docs.UncommittedChanges.CollectionChanged, AddressOf UncommittedChangesChangedHandler
      End If
      _activeDocumentService = Controller.ResourceContainer.Resources("ActiveDocumentService")
      AddHandler _activeDocumentService.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
    End Sub

#End Region

#Region "RemoveHandlers Method"

    ''' <summary>
    ''' Unhooks exactly what AddHandlers hooked. It then drops the service reference, so a second
    ''' call to AddHandlers fetches the service again.
    ''' </summary>
    Protected Overrides Sub RemoveHandlers()
      MyBase.RemoveHandlers()
      Dim docs As Cad.DocumentCollection = Controller.ResourceContainer.Resources("Documents")
      If docs IsNot Nothing Then
        RemoveHandler docs.UncommittedChanges.CollectionChanged, AddressOf UncommittedChangesChangedHandler
      End If
      RemoveHandler _activeDocumentService.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
      _activeDocumentService = Nothing
    End Sub

#End Region

#Region "UncommittedChangesChangedHandler"

    Private Sub UncommittedChangesChangedHandler(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
      OnUnCommittedChangesChanged()
    End Sub

    ''' <summary>
    ''' Updates CanExecute only when the count really changes. For example, counts of 0, then 2,
    ''' then 2, then 0 enable the command at 2, skip the repeated 2, and disable it at 0. Subclasses
    ''' can override this to react to changes too.
    ''' </summary>
    Protected Overridable Sub OnUnCommittedChangesChanged()
      Dim docs As Cad.DocumentCollection = TryCast( _
        Controller.ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
      If docs Is Nothing Then
        Exit Sub
      End If
      Dim uncommitedChangesCount As Integer = docs.UncommittedChanges.Count()
      If uncommitedChangesCount = _currentUncommittedChangesCount Then
        Exit Sub
      End If
      _currentUncommittedChangesCount = uncommitedChangesCount
      Me.CanExecute = _currentUncommittedChangesCount > 0
    End Sub

    ''' <summary>
    ''' Last pending-change count seen. It starts at 0, so an event that still reports 0 changes
    ''' leaves CanExecute untouched.
    ''' </summary>
    Private _currentUncommittedChangesCount As Integer = 0

#End Region

#Region "ActiveDocumentChangedHandler"

    Private Sub ActiveDocumentChangedHandler(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

#End Region

#End Region

  End Class

  Public Class ApplyCommand
    Inherits ApplyCancelCommandBase

    Protected Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Apply", "Apply changes", New ApplyIcon)
    End Sub

    ''' <summary>
    ''' A non-Nothing return value from the Properties_OK script method acts as a veto. Its text is
    ''' shown to the user and nothing is committed. Special attributes and the material rebuild
    ''' still run either way.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
      MyBase.DoExecute(parameter)
      Dim changesCommitted As Boolean = True
      If Controller.ResourceContainer.Resources.Contains("ScriptHost") Then
        ' Executes the Properties_OK method of the script if it exists
        Dim host As ScriptHost = CType(Controller.ResourceContainer.Resources("ScriptHost"), ScriptHost)
        If host.Implementation IsNot Nothing Then
          ' Stops at the first method whose name matches regardless of case, so the script runs at
          ' most once for each Apply.
          For Each scriptMethod As Method In host.Methods
            If scriptMethod.Name.Equals("Properties_OK", StringComparison.CurrentCultureIgnoreCase) Then
              Dim result As Object = host.Implementation.Invoke("Properties_OK", Nothing)
              If result IsNot Nothing Then
                changesCommitted = False
                MessageBox.Show(result.ToString())
              End If
              Exit For
            End If
          Next
        End If
      End If

      With Me.Controller
        ' Read before anything is committed, so the rebuild decision reflects the documents as
        ' they were when Apply was pressed.
        Dim docHasMatCh As Boolean = .GetDocumentsHaveMaterialChanges()

        Dim specialAttributeDefinitions As String = Me.Controller.SpecialAttributeDefinitions
        ' Definitions have the form "NAME=value; NAME2=value". An empty setting skips the parse,
        ' so GetSpecialAttributeMap never receives an empty string from here.
        If Not String.IsNullOrEmpty(specialAttributeDefinitions) Then
          Dim map As Dictionary(Of String, String) = Me.Controller.GetSpecialAttributeMap(specialAttributeDefinitions)
          .SetSpecialAttributes(map)
        End If

        ' Number generators are committed before the documents, and the selection is cleared only
        ' after a successful commit.
        If changesCommitted Then
          .CommitNumberGenerators()
          .CommitChanges()
          .ClearSelectedItems()
        End If
        If docHasMatCh Then
          .RebuildIfMaterialChangesOnAssemblyDocument()
        End If
      End With
      ' Reports the outcome to subclasses; the default only writes it to the trace.
      OnExecuted(changesCommitted)
    End Sub

    Protected Overridable Sub OnExecuted(ByVal changesCommitted As Boolean)
      Trace.WriteLine("Apply command executed. Changes committed: " & CStr(changesCommitted))
    End Sub

  End Class

  Public Class CancelCommand
    Inherits ApplyCancelCommandBase

    Protected Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Cancel", "Cancel changes", New CancelIcon)
    End Sub

    ''' <summary>
    ''' Roll back and reset happen before the script hook, so Properties_Cancel sees the documents
    ''' already reverted. Its return value is only displayed and does not stop the steps that
    ''' follow.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
      MyBase.DoExecute(parameter)
      With Me.Controller
        .RollbackNumberGenerators()
        .ResetChanges()
        If .ResourceContainer.Resources.Contains("ScriptHost") Then
          ' Executes the Properties_Cancel method of the script if it exists
          Dim host As ScriptHost = CType(.ResourceContainer.Resources("ScriptHost"), ScriptHost)
          If host.Implementation IsNot Nothing Then
            For Each scriptMethod As Method In host.Methods
              If scriptMethod.Name.Equals("Properties_Cancel", StringComparison.CurrentCultureIgnoreCase) Then
                Dim scriptMessage As Object = host.Implementation.Invoke("Properties_Cancel", Nothing)
                If scriptMessage IsNot Nothing Then
                  MessageBox.Show(scriptMessage.ToString())
                End If
                Exit For
              End If
            Next
          End If
        End If
        ' Commits whatever state the documents are in after the reset and the script hook, then
        ' clears the selection.
        .CommitChanges()
        .ClearSelectedItems()
      End With
    End Sub

  End Class

  Public Class CloseCommand
    Inherits ApplyCancelCommandBase

    Protected Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Close", "Close copy mode", New CancelIcon)
    End Sub

    ''' <summary>
    ''' Same rollback and reset as Cancel, but with no script hook and no commit.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
      MyBase.DoExecute(parameter)
      With Me.Controller
        .RollbackNumberGenerators()
        .ResetChanges()
        .ClearSelectedItems()
      End With

    End Sub

  End Class

End Class
