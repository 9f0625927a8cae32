' Defines the commands and presenters behind an item grid and the dialog that confirms uncommitted
' changes. ExecuteCommandCommand turns a CommandSection into a grid command. It either queues the
' section's custom action on the application or starts a workflow activity with the grid and its
' selected items. VariableValueChangedFeed identifies an item and a variable section by reference
' identity. VerifyUncommittedChangesPresenter lists uncommitted cache items as
' UncommittedChangePresenter rows, applies or cancels them through the mode, and then hands
' control back through a callback.
Option Strict On
Option Explicit On

Imports System.Windows.Input
Imports SolbeLia.Library.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Profile

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base for commands tied to one grid presenter; the grid's ServiceContainer is passed to
    ''' SimpleCommand, so the grid must be non-null before construction.
    ''' </summary>
    Public MustInherit Class ItemGridCommand
        Inherits Library.SimpleCommand

        Private ReadOnly _itemGrid As ItemGridPresenter
        Public ReadOnly Property ItemGrid As ItemGridPresenter
            Get
                Return _itemGrid
            End Get
        End Property

        Protected Sub New(itemGrid As ItemGridPresenter)
            MyBase.New(itemGrid.ServiceContainer, Nothing)
            _itemGrid = itemGrid
        End Sub

    End Class

    Public Class ExecuteCommandCommand
        Inherits ItemGridCommand

        Private ReadOnly _activity As ActivityHelper
        Private ReadOnly _command As CommandSection

        Public ReadOnly Property Command As CommandSection
            Get
                Return _command
            End Get
        End Property

        ''' <summary>
        ''' Copied from the section once in the constructor, so the value is fixed for the life of
        ''' the command.
        ''' </summary>
        Private _disableOnError As Boolean = False
        Public ReadOnly Property DisableOnError As Boolean
            Get
                Return _disableOnError
            End Get
        End Property

        Friend Sub New(itemGrid As ItemGridPresenter, command As CommandSection)
            MyBase.New(itemGrid)
            _command = command
            _disableOnError = command.DisableOnError

            Header = command.Header
            ' If the section has no activity, the command is enabled only when it has a custom
            ' action. If it names an activity, the command is enabled only when the mode has that
            ' activity id; otherwise CanExecute is not assigned here and _activity stays Nothing.
            If command.Activity Is Nothing Then
                If command.CustomAction Is Nothing Then
                    CanExecute = False
                Else
                    CanExecute = True
                End If
            Else
                If itemGrid.Mode.Activities.ContainsKey(command.Activity.Id) Then
                    _activity = itemGrid.Mode.Activities(command.Activity.Id)
                    CanExecute = True
                End If
            End If

        End Sub

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)

            ' The usage record is written before branching, so it is logged even when neither
            ' branch runs anything.
            UsageProxy.ObveVik6.TableViewTab.CommandExecuted(_command.Header)

            If _activity Is Nothing Then
                If _command.CustomAction IsNot Nothing Then
                    Dim application = ItemGrid.Mode.Application
                    ' The action and its context are created on the calling thread; only Execute
                    ' runs inside the queued task, which receives the task's token.
                    Dim customAction = New CustomAction(_command)
                    Dim context = New ApplicationExecutionContext(application, _command)
                    application.EnqueueTask(Sub(token)
                                                Try
                                                    customAction.Execute(context, token)
                                                Finally
                                                    ' The context is disposed whether Execute completes
                                                    ' or throws, and only after the queued work ends,
                                                    ' not when DoExecute returns.
                                                    context.Dispose()
                                                End Try
                                            End Sub, "Run custom action", Nothing, Nothing, False, False)
                End If
            Else
                RunActivity()
            End If
        End Sub

        Private Sub RunActivity()
            ' With an empty selection the activity is not started at all.
            Dim ti = ItemGrid.SelectedItems.FirstOrDefault()

            If ti Is Nothing Then
                Return
            End If

            Dim item = CType(ti, ItemItemPresenter).Item

            ' The grid goes in under "ItemTable" and the selection under "SelectedItems". That
            ' selection is a deferred LINQ projection, so it reads the grid's selection at the
            ' moment the activity enumerates it. The first lambda does nothing. Each of the last
            ' three lambdas calls ResetDocumentEvents, so the reset runs on whichever of those
            ' callbacks the activity invokes.
            _activity.DocumentManagerMode.RunWorkflowActivity(_activity, _command.CreatedByFeature, New Dictionary(Of String, Object) From {
                              {"ItemTable", ItemGrid},
                              {"SelectedItems", ItemGrid.SelectedItems.Select(Function(ti2) CType(ti2, ItemItemPresenter).Item)}},
                              Sub()
                              End Sub,
                              Sub(result, message, returnValue) _activity.DocumentManagerMode.Application.ResetDocumentEvents(),
                              Sub() _activity.DocumentManagerMode.Application.ResetDocumentEvents(),
                              Sub(ex) _activity.DocumentManagerMode.Application.ResetDocumentEvents(),
                              Nothing, False, Nothing)
        End Sub
    End Class

    Partial Public Class VariableValueChangedFeed
        Private _isItemSpecific As Boolean
        Public ReadOnly Property IsItemSpecific As Boolean
            Get
                Return _isItemSpecific
            End Get
        End Property

        Public ReadOnly Property Item As Item
            Get
                Return _item
            End Get
        End Property

        Private _variable As VariableSection
        Public ReadOnly Property Variable As VariableSection
            Get
                Return _variable
            End Get
        End Property

        ''' <summary>
        ''' _isItemSpecific is not set here and stays False.
        ''' </summary>
        Public Sub New(item As Item, variableSection As VariableSection)
            _item = item
            _variable = variableSection
        End Sub

        Public Overrides Function ToString() As String
            ' For example, item Id "A1" and variable Name "Width" give "A1 variable Width has
            ' changed."
            Return $"{_item.Id} variable {_variable.Name} has changed."
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim compare = TryCast(obj, VariableValueChangedFeed)
            If compare Is Nothing Then
                Return False
            Else
                ' Equality is by reference: two feeds are equal only when both hold the same Item
                ' object and the same VariableSection object, not merely equal values.
                Return (compare._item Is _item) And (compare._variable Is _variable)
            End If

        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Combines both hash codes with a bitwise Or, so two feeds that Equals treats as equal
            ' share a hash.
            Return _item.GetHashCode Or _variable.GetHashCode
        End Function
    End Class

    ''' <summary>
    ''' Dialog content that shows the mode's uncommitted cache items. Ok applies them and Cancel
    ''' discards them through the mode; either way the dialog closes and the callback runs.
    ''' </summary>
    Public Class VerifyUncommittedChangesPresenter
        Inherits Library.Application.DialogContentPresenter

        Private _callback As Action
        Private _mode As DocumentManagerMode
        Private _uncommittedChanges As IEnumerable(Of UncommittedChangePresenter)
        Public Sub New(mode As DocumentManagerMode, callback As Action)
            MyBase.New(mode.Application)
            _mode = mode
            _callback = callback
            ' The presenters are built once here from the current uncommitted cache items,
            ' ordered by cache key.
            _uncommittedChanges = mode.DocumentReferences.UncommittedCacheItems.OrderBy(Function(ci) ci.Cache.Key).Select(Function(ci) New UncommittedChangePresenter(ServiceContainer, ci)).ToArray()
            ' Both commands are always enabled, and their Executed events are handled through the
            ' WithEvents fields below.
            _okCommand = New Library.SimpleCommand(mode.Application, Nothing) With {
                .CanExecute = True,
                .Header = "Ok"
            }
            _cancelCommand = New Library.SimpleCommand(mode.Application, Nothing) With {
                .CanExecute = True,
                .Header = "Cancel"
            }
        End Sub

        ''' <summary>
        ''' Read-only row for one cache item. Name, OriginalValue and CurrentValue are read live
        ''' from the cache item, while the document, configuration and type are captured once.
        ''' </summary>
        Public Class UncommittedChangePresenter
            Inherits Library.PresenterBase

            Private _cacheItem As CacheItem
            Public ReadOnly Property CacheItem As CacheItem
                Get
                    Return _cacheItem
                End Get
            End Property

            Private _type As String
            Public ReadOnly Property Type As String
                Get
                    Return _type
                End Get
            End Property

            Private _documentName As String
            Public ReadOnly Property DocumentName As String
                Get
                    Return _documentName
                End Get
            End Property

            Public ReadOnly Property Name As String
                Get
                    Return _cacheItem.Name
                End Get
            End Property

            Public ReadOnly Property OriginalValue As String
                Get
                    Return _cacheItem.OriginalValue
                End Get
            End Property

            Private _configurationName As String
            Public ReadOnly Property ConfigurationName As String
                Get
                    Return _configurationName
                End Get
            End Property

            Public ReadOnly Property CurrentValue As String
                Get
                    Return _cacheItem.Expression
                End Get
            End Property

            Friend Sub New(serviceContainer As Interfaces.Application.IServiceContainer, cacheItem As CacheItem)
                MyBase.New(serviceContainer)
                _cacheItem = cacheItem
                ' Without a document reference, DocumentName and ConfigurationName stay Nothing.
                If _cacheItem.Cache.DocumentReference IsNot Nothing Then
                    _documentName = _cacheItem.Cache.DocumentReference.Key
                    _configurationName = _cacheItem.Cache.DocumentReference.ConfigurationName
                End If
                ' The runtime type name of the cache item, so a subclass instance shows the
                ' subclass name.
                _type = _cacheItem.GetType.Name
            End Sub

            Protected Overrides Sub Dispose(disposing As Boolean)
                MyBase.Dispose(disposing)
                ' The reference is cleared after base disposal, so Name, OriginalValue and
                ' CurrentValue fail if read after Dispose.
                _cacheItem = Nothing
            End Sub
        End Class

        ''' <summary>
        ''' Exposes the DocumentManagerMode passed to the constructor.
        ''' </summary>
        Public ReadOnly Property NewProperty As DocumentManagerMode
            Get
                Return _mode
            End Get
        End Property

        Public ReadOnly Property UncommittedChanges As IEnumerable(Of UncommittedChangePresenter)
            Get
                Return _uncommittedChanges
            End Get
        End Property

        Private WithEvents _okCommand As Library.SimpleCommand
        Public ReadOnly Property OkCommand As Library.SimpleCommand
            Get
                Return _okCommand
            End Get
        End Property

        Private WithEvents _cancelCommand As Library.SimpleCommand
        Public ReadOnly Property CancelCommand As Library.SimpleCommand
            Get
                Return _cancelCommand
            End Get
        End Property

        ''' <summary>
        ''' Changes are applied before the dialog closes, and the callback runs last, so it sees the
        ''' applied state.
        ''' </summary>
        Private Sub _okCommand_Executed(sender As Object, e As EventArgs) Handles _okCommand.Executed
            _mode.ApplyChanges()
            Dialog.Close()
            _callback.Invoke()
        End Sub

        ''' <summary>
        ''' Same order as Ok, but the mode discards the changes instead of applying them.
        ''' </summary>
        Private Sub _cancelCommand_Executed(sender As Object, e As EventArgs) Handles _cancelCommand.Executed
            _mode.CancelChanges()
            Dialog.Close()
            _callback.Invoke()
        End Sub

        Public Overrides ReadOnly Property Header As String
            Get
                Return "Verify uncommitted changes"
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            ' Each presenter built in the constructor is disposed.
            If _uncommittedChanges IsNot Nothing Then
                ' Iterates a copy and then clears the field, so a second Dispose call does
                ' nothing.
                For Each uncommittedChange In _uncommittedChanges.ToArray()
                    uncommittedChange.Dispose()
                Next
                _uncommittedChanges = Nothing
            End If

        End Sub
    End Class

End Namespace
