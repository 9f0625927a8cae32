' Presenters for feature sections. The generic base validates a feature subtree; the concrete
' presenter adds targeting, editing, drag-and-drop and context-menu behaviour for user-defined
' features. Validation walks child features recursively, turning a child that was not rebuilt
' correctly into a warning and the section's own failure into an error. The concrete presenter
' shares the mode's TargetFeatureRef with SetAsCurrentTargetMenuItem. A double-click stores this
' section's Id there, then the previous target's presenter and this one raise events, so each
' rereads IsCurrentTarget.
Imports System
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports System.Linq
Imports System.Windows
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class FeatureSectionPresenter(Of T As FeatureSection)
    Inherits ProfileSectionPresenter(Of T)


    Public Sub New(serviceContainer As IServiceContainer, section As T)
        MyBase.New(serviceContainer, section)
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim result = MyBase.DoValidate()
        ' Suppressed sections skip the feature checks and return the base result unchanged.
        If (Me.Visibility = ProfileSectionVisibility.Suppressed) Then
            Return result
        End If

        ' Declared before it is assigned so the lambda can call itself. A branch stops at its
        ' first failed node, so that node's descendants are not visited. Example: child A fails,
        ' giving one warning with A's children skipped; child B passes but its child C fails,
        ' giving a warning from C.
        Dim validateChild As Action(Of FeatureSection) = Sub(f As FeatureSection)
                                                             If (Not f.IsRebuiltCorrectly) Then
                                                                 result.TryAddWarning(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
                                                                 Return
                                                             End If
                                                             For Each child As FeatureSection In f.Children
                                                                 validateChild.Invoke(child)
                                                             Next
                                                         End Sub

        For Each child As FeatureSection In Me.Section.Children
            validateChild.Invoke(child)
        Next

        ' The section's own rebuild failure is added as an error, not a warning, even though the
        ' same ChildSectionHasErrorsWarning type is used.
        If (Not Me.Section.IsRebuiltCorrectly) Then
            result.TryAddError(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
        End If
        Return result
    End Function

    Friend Overrides Sub UpdateHeader()
        Me.Header = Me.Section.DisplayName
    End Sub

End Class

Public Class FeatureSectionPresenter
    Inherits FeatureSectionPresenter(Of UserDefinedFeatureSection)


    Public Sub New(serviceContainer As IServiceContainer, section As UserDefinedFeatureSection)
        MyBase.New(serviceContainer, section)
    End Sub

    ''' <summary>
    ''' Returns False only when there is no section; otherwise the double-click is handled by making
    ''' this feature the current target.
    ''' </summary>
    Public Overrides Function OnDoubleClick() As Boolean
        If (Me.Section Is Nothing) Then
            Return False
        End If

        Dim oldTargetRefId = Me.ProfileEditorModePresenter.Mode.TargetFeatureRef
        Me.ProfileEditorModePresenter.Mode.TargetFeatureRef = Me.Section.Id

        ' A null or empty previous id means there was no earlier target to refresh.
        If (Not String.IsNullOrEmpty(oldTargetRefId)) Then
            Dim previousTarget = Me.ProfileEditorModePresenter.Mode.Profile.Root.FindChild(oldTargetRefId, False)
            Dim previousTargetPresenter = Me.ProfileEditorModePresenter.Root.FindPresenter(previousTarget)
            ' The null-conditional call covers a previous target that has no presenter in the
            ' tree.
            previousTargetPresenter?.RaiseEvents()
        End If

        Me.RaiseEvents()

        Return True
    End Function

    ''' <summary>
    ''' Reads the live active mode on each access. It is False when the service container is not the
    ''' Application or the active mode is not a ProfileEditorMode.
    ''' </summary>
    Public Overrides ReadOnly Property IsCurrentTarget As Boolean
        Get
            Dim application = TryCast(Me.ServiceContainer, Application)
            If (application IsNot Nothing) Then
                Dim profileEditorMode = TryCast(application.ActiveMode, ProfileEditorMode)
                If (profileEditorMode IsNot Nothing) Then
                    Return profileEditorMode.TargetFeatureRef = Me.Section.Id
                End If
            End If
            Return False
        End Get
    End Property

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New FeatureEditorPresenter(Me, editorClosed)
    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim result = MyBase.InternalCreateContextMenu()
        ' Iterates over a ToList snapshot, so removing from result.Children doesn't change the
        ' collection being enumerated. The base menu's items for adding built-in or file-based
        ' child features are dropped.
        result.Children.ToList().ForEach(Sub(p)
                                             If (TypeOf p Is AddChildSectionMenuItem(Of BuiltinFeatureSection)) Then
                                                 result.Children.Remove(p)
                                             End If

                                             If (TypeOf p Is AddChildSectionMenuItem(Of FileBasedFeatureSection)) Then
                                                 result.Children.Remove(p)
                                             End If

                                         End Sub)
        ' The six items below appear in the order they are added.
        result.Children.Add(New SaveFeatureAsMenuItem(result, Me))
        result.Children.Add(New BrowseForFeatureMenuItem(result, Me))
        result.Children.Add(New BuiltinFeaturesMenuItem(result))
        result.Children.Add(New CleanUpMenuItem(result, Me))
        result.Children.Add(New MoveToNewFolderMenuItem(result, Me))
        result.Children.Add(New SetAsCurrentTargetMenuItem(result, Me))
        Return result
    End Function

    Friend Overrides Function GetActualDropTarget(droppedSectionType As Type, keyStates As DragDropKeyStates) As ProfileSectionPresenter
        ' With Shift held, this feature itself receives the drop; otherwise the base presenter
        ' picks the target.
        If ((keyStates And DragDropKeyStates.ShiftKey) = DragDropKeyStates.ShiftKey) Then
            Return Me
        End If
        Return MyBase.GetActualDropTarget(droppedSectionType, keyStates)
    End Function

    Public Overrides Sub Drop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates)
        MyBase.Drop(other, effects, keyStates)
    End Sub

    Friend Overrides Sub UpdateHeader()
        ' Uses the user-given Name, unlike the generic presenter, which uses DisplayName.
        Me.Header = Me.Section.Name
    End Sub

End Class
