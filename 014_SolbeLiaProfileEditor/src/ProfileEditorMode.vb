' Defines the profile editor's menu commands, the context menu base for profile sections, and the
' editor for activity sections. Every command class gets its profile editor mode through
' ProfileEditorModeMenuItem. In DoExecute, each command hands its work to RunAsTask, which queues
' it on the mode's application instead of running it inline. Each command sets CanExecute either
' in its constructor or in an UpdateState override. ActivityEditor builds a toolbox and a
' WorkflowDesigner for a section. It writes designer edits back to the section's Implementation
' through undoable units, and it rebuilds the designer whenever undo or redo replaces that text.
Imports System.Activities.Core.Presentation
Imports System.Activities.Core.Presentation.Factories
Imports System.Activities.Presentation
Imports System.Activities.Presentation.Toolbox
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Diagnostics
Imports System.Activities
Imports System.Activities.Statements

''' <summary>
''' Enabled at all times through UpdateState; running it queues a rebuild of the mode.
''' </summary>
Public Class RebuildProfileCommand
    Inherits FileGroupMenuItem

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)
    End Sub

    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()

        CanExecute = True
    End Sub

    ''' <summary>
    ''' The base DoExecute runs first, then the rebuild is queued, so Mode.Rebuild runs later as an
    ''' application task and not on the caller's stack.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        RunAsTask(Sub()
                      Mode.Rebuild()
                  End Sub)
    End Sub
End Class

Public Class OpenProfileFolderCommand
    Inherits FileGroupMenuItem

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' Enabled only when the profile has a directory name, so an empty or null DirectoryName
    ''' disables it.
    ''' </summary>
    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()

        If String.IsNullOrEmpty(Profile.DirectoryName) Then
            CanExecute = False
        Else
            CanExecute = True
        End If
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' The CommandTabs call comes before Mode.OpenProfileFolder inside the same queued task.
        RunAsTask(Sub()
                      UsageProxy.ProfileEditor.CommandTabs.OpenProfileFolder()

                      Mode.OpenProfileFolder()
                  End Sub)
    End Sub
End Class

''' <summary>
''' Has no UpdateState override, so it stays enabled from construction unless the base class changes
''' CanExecute.
''' </summary>
Public Class OpenCacheFolderCommand
    Inherits FileGroupMenuItem

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)

        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        RunAsTask(Sub()
                      UsageProxy.ProfileEditor.CommandTabs.OpenCacheFolder()

                      Mode.OpenCacheFolder()
                  End Sub)
    End Sub
End Class

''' <summary>
''' Holds the search text typed into the menu's text input and queues a section search with it.
''' </summary>
Public Class FindCommand
    Inherits FileGroupMenuItem
    Implements ITextInputMenuItemPresenter

    ''' <summary>
    ''' Backing field for Text; it is null until the input sets a value, and it is passed to
    ''' FindSections unchanged.
    ''' </summary>
    Private _findText As String

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)

        CanExecute = True
    End Sub

    Public Property Text As String Implements ITextInputMenuItemPresenter.Text
        Get
            Return _findText
        End Get
        Set(value As String)
            _findText = value
        End Set
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' The lambda reads _findText when the task runs, not when it is queued, so text changed in
        ' between is the text that gets searched.
        RunAsTask(Sub()
                      Mode.FindSections(_findText)
                  End Sub)
    End Sub
End Class

''' <summary>
''' Adds no behaviour of its own, so executing it runs the inherited DoExecute and queues
''' Mode.Rebuild. Its task text still names ClearFindResultsCommand, because RunAsTask uses the
''' runtime type name.
''' </summary>
Public Class ClearFindResultsCommand
    Inherits RebuildProfileCommand

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)

        CanExecute = True
    End Sub
End Class

''' <summary>
''' Base for commands bound to a ProfileEditorMode; it owns the mode reference and the task queueing
''' shared by all of them.
''' </summary>
Public Class ProfileEditorModeMenuItem
    Inherits MenuItemPresenterBase

    Friend Sub New(parent As IMenuItemPresenter,
                   mode As ProfileEditorMode)
        MyBase.New(parent)

        _mode = mode
    End Sub

    ''' <summary>
    ''' A child item shares its parent's mode, so a whole menu tree works on one ProfileEditorMode.
    ''' </summary>
    Friend Sub New(parent As ProfileEditorModeMenuItem)
        Me.New(parent, parent.Mode)
    End Sub

    ''' <summary>
    ''' WithEvents makes Mode_PropertyChanged receive this mode's PropertyChanged events.
    ''' </summary>
    Private WithEvents _mode As ProfileEditorMode

    Public ReadOnly Property Mode As ProfileEditorMode
        Get
            Return _mode
        End Get
    End Property

    ''' <summary>
    ''' Empty hook; subclasses override it to react to property changes on the mode.
    ''' </summary>
    Protected Overridable Sub Mode_PropertyChanged(sender As Object,
                                                   e As PropertyChangedEventArgs) Handles _mode.PropertyChanged
    End Sub

    ''' <summary>
    ''' Empty hook; the command overrides above call it through MyBase and then set CanExecute.
    ''' </summary>
    Protected Overridable Sub UpdateState()
    End Sub

    ''' <summary>
    ''' Queues the callback on the mode's application with a label built from the runtime type, for
    ''' example "Executing command SaveProfileCommand". String.Format has no placeholders here, so
    ''' the text passes through unchanged.
    ''' </summary>
    Protected Sub RunAsTask(callback As ApplicationBase.TaskDelegate)
        Dim text = String.Format("Executing command " & Me.GetType().Name)

        _mode.Application.EnqueueTask(callback,
                                      text,
                                      Nothing,
                                      Nothing,
                                      False,
                                      False)
    End Sub
End Class

''' <summary>
''' Base for context menu items of a profile section; every item in one tree refers to the same
''' section presenter.
''' </summary>
Public Class ProfileSectionContextMenuItem
    Inherits MenuItemPresenterBase

    ''' <summary>
    ''' Root item, built from the section's service container rather than from a parent item.
    ''' </summary>
    Friend Sub New(section As ProfileSectionPresenter)
        MyBase.New(section.ServiceContainer)

        _section = section
    End Sub

    Friend Sub New(parent As MenuItemPresenterBase,
                   section As ProfileSectionPresenter)
        MyBase.New(parent)

        _section = section
    End Sub

    ''' <summary>
    ''' Nested item, which takes the section from its parent and passes a localization path to the
    ''' base.
    ''' </summary>
    Friend Sub New(parent As ProfileSectionContextMenuItem,
                   localizationPath As String)
        MyBase.New(parent, localizationPath)

        _section = parent.SectionPresenter
    End Sub

    Private ReadOnly _section As ProfileSectionPresenter

    Public ReadOnly Property SectionPresenter As ProfileSectionPresenter
        Get
            Return _section
        End Get
    End Property

    Private _profileEditorModePresenter As ProfileEditorModePresenter

    ''' <summary>
    ''' Read through the section each time; the private field above is not consulted.
    ''' </summary>
    Public ReadOnly Property ProfileEditorModePresenter As ProfileEditorModePresenter
        Get
            Return _section.ProfileEditorModePresenter
        End Get
    End Property

    ''' <summary>
    ''' Refreshes the tree depth-first. Each child is cast to ProfileSectionContextMenuItem, so
    ''' every child must be of that type or the loop throws InvalidCastException.
    ''' </summary>
    Public Overridable Sub Update()
        For Each child As ProfileSectionContextMenuItem In Children
            child.Update()
        Next child
    End Sub
End Class

''' <summary>
''' Enabled at all times, so it covers profiles with no directory name, where SaveProfileCommand is
''' disabled.
''' </summary>
Public Class SaveProfileAsCommand
    Inherits FileGroupMenuItem

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)
    End Sub

    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()

        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        RunAsTask(Sub()
                      Mode.SaveProfileAs()
                  End Sub)
    End Sub
End Class

Public Class SaveProfileCommand
    Inherits FileGroupMenuItem

    Friend Sub New(parent As ProfileEditorModeMenuItem)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' Enabled only with unsaved changes and a directory to save into; for example, a changed
    ''' profile with an empty DirectoryName stays disabled.
    ''' </summary>
    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()

        If Profile.HasChanges Then
            If String.IsNullOrEmpty(Profile.DirectoryName) Then
                CanExecute = False
            Else
                CanExecute = True
            End If
        Else
            CanExecute = False
        End If
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        RunAsTask(Sub()
                      Mode.SaveProfile()
                  End Sub)
    End Sub
End Class

''' <summary>
''' Full-size editor for an activity section. It hosts a WorkflowDesigner and a toolbox and turns
''' designer edits into undoable updates of the section's Implementation.
''' </summary>
Public Class ActivityEditor
    Inherits GenericEditorPresenter(Of ActivitySectionPresenter)

    Friend Sub New(section As ActivitySectionPresenter,
                   editorClosed As EditorClosedDelegate)
        MyBase.New(section,
                   editorClosed)

        ' Debug symbols are stripped from the section as soon as the editor is constructed; the
        ' string is a tag passed to RemoveDebugSymbols.
        section.Section.RemoveDebugSymbols(".ctor")
    End Sub

    Private _toolBox As ToolboxControl

    Public ReadOnly Property Toolbox As ToolboxControl
        Get
            Return _toolBox
        End Get
    End Property

    ''' <summary>
    ''' Raised after CreateDesigner replaces _designer, so hosts can attach the new designer
    ''' instance.
    ''' </summary>
    Public Event DesignerChanged As EventHandler

    ''' <summary>
    ''' WithEvents moves the ModelChanged handler to each new instance when CreateDesigner assigns
    ''' this field.
    ''' </summary>
    Private WithEvents _designer As WorkflowDesigner

    Public ReadOnly Property Designer As WorkflowDesigner
        Get
            Return _designer
        End Get
    End Property

    Public Overrides ReadOnly Property IsFullSizeEditor As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Overrides Sub Closed()
        MyBase.Closed()
    End Sub

    Friend Overrides Sub Activated()
        MyBase.Activated()
    End Sub

    ''' <summary>
    ''' Uses each presenter's ActivityType and DisplayName, so the toolbox shows the presenter's
    ''' label instead of the type name.
    ''' </summary>
    Private Shared Function CreateToolboxCategory(title As String,
                                                  statements As IEnumerable(Of ToolboxItemPresenter)) As ToolboxCategory
        Dim category = New ToolboxCategory(title)

        For Each activity In statements
            Dim toolboxItemWrapper = New ToolboxItemWrapper(activity.ActivityType,
                                                            Nothing,
                                                            activity.DisplayName)
            category.Add(toolboxItemWrapper)
        Next activity

        Return category
    End Function

    ''' <summary>
    ''' Wraps bare activity types, which show with the wrapper's default name.
    ''' </summary>
    Private Shared Function CreateToolboxCategory(title As String,
                                                  statements As IEnumerable(Of Type)) As ToolboxCategory
        Dim category = New ToolboxCategory(title)

        For Each activity In statements
            Dim toolboxItemWrapper = New ToolboxItemWrapper(activity)
            category.Add(toolboxItemWrapper)
        Next activity

        Return category
    End Function

    Private Sub CreateToolboxCategories()
        ' A failed factory initialization is only traced; the custom categories below still read
        ' ActivityFactory.Instance.
        Try
            ActivityFactory.Initialize(ServiceContainer)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        ' ForEachWithBodyFactory and Switch are open generic types, so their type argument is left
        ' open here.
        Dim primitives = {
                GetType(InvokeMethod),
                GetType(Sequence),
                GetType([If]),
                GetType(Assign),
                GetType(DoWhile),
                GetType([While]),
                GetType(ForEachWithBodyFactory(Of )),
                GetType(Switch(Of )),
                GetType(TryCatch),
                GetType(Delay)
        }
        _toolBox.Categories.Add(CreateToolboxCategory("Primitives", primitives))

        ' State machine
        Dim stateMachine = {
                GetType(StateMachine),
                GetType(Transition),
                GetType(State),
                GetType(FinalState)}
        ' Categories appear in the order added: Primitives, State machine, then one per factory
        ' group.
        _toolBox.Categories.Add(CreateToolboxCategory("State machine", stateMachine))

        ' Custom
        For Each group In ActivityFactory.Instance.ActivityGroups
            Dim custom = CreateToolboxCategory(group.Name, group.Activities)
            _toolBox.Categories.Add(custom)
        Next group
    End Sub

    ''' <summary>
    ''' Builds the toolbox and designer inside one timing scope, then invokes the callback once both
    ''' exist.
    ''' </summary>
    Public Sub InitializeDesigner(callback As Action)
        Using New Global.SolbeLia.Library.Diagnostics.TimeMeasure("Creating controls")
            ' Registers the standard workflow activity designers before the designer is created.
            Dim rxstaionDesignerMetadata = New DesignerMetadata()
            rxstaionDesignerMetadata.Register()

            _toolBox = New ToolboxControl()
            CreateToolboxCategories()

            CreateDesigner()
        End Using

        callback.Invoke()
    End Sub

    ''' <summary>
    ''' Each call creates a new designer and drops the previous one; undo and redo use this to
    ''' reload from the section's Implementation.
    ''' </summary>
    Private Sub CreateDesigner()
        _designer = New WorkflowDesigner()

        Dim config = _designer.Context.Services.GetRequiredService(Of DesignerConfigurationService)()
        config.AutoSurroundWithSequenceEnabled = True
        config.MultipleItemsContextMenuEnabled = True
        config.MultipleItemsDragDropEnabled = True
        config.PanModeEnabled = True
        config.RubberBandSelectionEnabled = True
        config.AnnotationEnabled = True
        config.LoadingFromUntrustedSourceEnabled = True
        config.TargetFrameworkName = New System.Runtime.Versioning.FrameworkName(".NETFramework,Version=v4.5")

        ' Publishes the helper in the designer's context so activity designers can resolve it for
        ' this section.
        _designer.Context.Services.Publish(Of ObveVik.Activities.ActivityDesignerHelper)(New ObveVik.ActivityDesignerHelper(ServiceContainer,
                                                                                                                                    SectionPresenter.Section))

        ' With no stored implementation, a default one is generated, loaded and committed at once
        ' as a user change.
        If String.IsNullOrEmpty(SectionPresenter.Section.Implementation) Then
            Dim text = ActivityFactory.CreateDefaultImplementation(SectionPresenter.Section)
            ' If parsing or stripping fails, the generated text is loaded unstripped.
            Try
                Dim element = System.Xml.Linq.XElement.Parse(text)
                ActivitySection.RemoveDebugSymbols(element)
                text = element.ToString()
            Catch ex As Exception
                Trace.WriteLine("Failed to strip debug symbols from default implementation.")
                Trace.WriteLine(ex.Message)
            End Try

            _designer.Text = text

            Using New Global.SolbeLia.Library.Diagnostics.TimeMeasure("Loading workflow")
                _designer.Load()
            End Using

            Using New Global.SolbeLia.Library.Diagnostics.TimeMeasure("Committing new workflow")
                UserMadeChanges()
            End Using

        Else
            ' An existing implementation is loaded as stored, with no UserMadeChanges call.
            _designer.Text = SectionPresenter.Section.Implementation

            Using New Global.SolbeLia.Library.Diagnostics.TimeMeasure("Loading workflow")
                _designer.Load()
            End Using
        End If

        RaiseEvent DesignerChanged(Me,
                                   EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Flushes the designer into its Text and compares that with the section. An undo unit is added
    ''' only when the text differs, so an unchanged workflow adds nothing.
    ''' </summary>
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        Me._designer.Flush()

        Dim undoMan = ServiceContainer.GetService(Of UndoManager)
        Dim newText = Me._designer.Text

        Dim description = $"Update activity {SectionPresenter.Header}"

        ' Flag shared by the do callback across runs. The first run leaves the current designer
        ' alone because it already shows newText, and every later run (a redo) reloads the
        ' designer from the section.
        Dim removeDebugSymbols = False
        Dim oldText = SectionPresenter.Section.Implementation

        If Not SectionPresenter.Section.Implementation = newText Then
            undoMan.Add(New CallbackUndoUnit(Me,
                                             description,
                                             Sub()
                                                 SectionPresenter.Section.Implementation = newText
                                                 SectionPresenter.Section.RemoveDebugSymbols("CommitChanges")
                                                 MyBase.CommitChanges()

                                                 If removeDebugSymbols Then
                                                     CreateDesigner()
                                                 Else
                                                     removeDebugSymbols = True
                                                 End If
                                             End Sub,
                                             Sub()
                                                 ' Undo restores the previous text and rebuilds the
                                                 ' designer from it. If oldText is empty,
                                                 ' CreateDesigner generates and commits a default
                                                 ' implementation instead.
                                                 SectionPresenter.Section.Implementation = oldText

                                                 CreateDesigner()
                                             End Sub))
        End If
    End Sub

    ''' <summary>
    ''' Each model edit strips debug symbols from the section and then reports the change, which
    ''' leads to CommitChanges.
    ''' </summary>
    Private Sub _designer_ModelChanged(sender As Object, e As EventArgs) Handles _designer.ModelChanged
        SectionPresenter.Section.RemoveDebugSymbols(NameOf(_designer_ModelChanged))

        UserMadeChanges()
    End Sub
End Class
