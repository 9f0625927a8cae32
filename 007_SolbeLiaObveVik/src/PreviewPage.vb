' Wizard step that previews the custom properties chosen on the part, assembly and drawing
' property pages before the profile is generated. Activate walks back through the chain of
' previous pages, copies each page's sorted properties and moves names shared by part and assembly
' into a separate model list. It then rebuilds four UiGroupPresenter groups that the Groups
' collection exposes. The next step is always a new GenerateNewProfilePage.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel

Namespace SolbeLia.ObveVik
Public Class PreviewPage
    Inherits ProfileWizardPage

    ''' <summary>
    ''' Replaced with a new instance on each Activate, so references held from an earlier activation
    ''' go stale.
    ''' </summary>
    Private _modelGroup As UiGroupPresenter
    Private _partGroup As UiGroupPresenter
    Private _assemblyGroup As UiGroupPresenter
    Private _drawingGroup As UiGroupPresenter

    ''' <summary>
    ''' Read-only so bindings to Groups keep the same collection. Activate clears and refills it in
    ''' the order model, part, assembly, drawing.
    ''' </summary>
    Private ReadOnly _groups As New ObservableCollection(Of UiGroupPresenter)

    Public Sub New(parent As ProfileWizardPresenter, previousPage As PropertiesToIncludePage)
        MyBase.New(parent, previousPage)

        Me.Title = "Preview"
    End Sub

    Public Overloads ReadOnly Property PreviousPage As DrawingPropertiesPage
        Get
            Return DirectCast(MyBase.PreviousPage, DrawingPropertiesPage)
        End Get
    End Property

    Public ReadOnly Property ModelGroup As UiGroupPresenter
        Get
            Return Me._modelGroup
        End Get
    End Property
    Public ReadOnly Property PartGroup As UiGroupPresenter
        Get
            Return Me._partGroup
        End Get
    End Property
    Public ReadOnly Property AssemblyGroup As UiGroupPresenter
        Get
            Return Me._assemblyGroup
        End Get
    End Property
    Public ReadOnly Property DrawingGroup As UiGroupPresenter
        Get
            Return Me._drawingGroup
        End Get
    End Property

    ''' <summary>
    ''' The argument is ignored. A fresh page is built with this page as its predecessor on every
    ''' call.
    ''' </summary>
    Public Overrides Function GetNextPage(previousPage As WizardPagePresenter) As WizardPagePresenter
        Return New GenerateNewProfilePage(DirectCast(Me.Parent, ProfileWizardPresenter), Me)
    End Function


    ''' <summary>
    ''' Each activation clears Groups and then adds the four groups again.
    ''' </summary>
    Public Overrides Sub Activate()
        MyBase.Activate()

        ' The chain runs back from drawing to assembly to part. Each cast fails at run time if the
        ' pages were linked in another order.
        Dim partPropertiesPage As PartPropertiesPage = Me.PreviousPage.PreviousPage.PreviousPage
        Dim assemblyPropertiesPage As AssemblyPropertiesPage = Me.PreviousPage.PreviousPage
        Dim drawingPropertiesPage As DrawingPropertiesPage = Me.PreviousPage


        ' The copies let matched entries be removed locally without altering the lists held by the
        ' earlier pages.
        Dim modelProperties As New List(Of CustomPropertyPresenter)
        Dim partProperties As New List(Of CustomPropertyPresenter)(partPropertiesPage.SortedProperties)
        Dim assemblyProperties As New List(Of CustomPropertyPresenter)(assemblyPropertiesPage.SortedProperties)
        Dim drawingProperties As New List(Of CustomPropertyPresenter)(drawingPropertiesPage.SortedProperties)

        ' A part property counts as a model property when the assembly list holds the same name
        ' under invariant-culture, case-insensitive comparison. The part's own presenter is kept,
        ' so its IsSelected flag decides whether it shows.
        For Each partProperty As CustomPropertyPresenter In partProperties

            If (From p2 In assemblyProperties Where p2.PropertyName.Equals(partProperty.PropertyName, StringComparison.InvariantCultureIgnoreCase) Select p2).Count > 0 Then
                modelProperties.Add(partProperty)
            End If
        Next


        ' For each model property, the first name match is removed from both the part list and the
        ' assembly list. For example, part {Material, Mass} and assembly {MATERIAL, Author} give
        ' model {Material}, part {Mass} and assembly {Author}.
        For Each modelProperty As CustomPropertyPresenter In modelProperties

            Dim partProperty As CustomPropertyPresenter = (From p2 In partProperties Where p2.PropertyName.Equals(modelProperty.PropertyName, StringComparison.InvariantCultureIgnoreCase) Select p2).FirstOrDefault()
            Dim assemblyProperty As CustomPropertyPresenter = (From p2 In assemblyProperties Where p2.PropertyName.Equals(modelProperty.PropertyName, StringComparison.InvariantCultureIgnoreCase) Select p2).FirstOrDefault()
            If partProperty IsNot Nothing Then
                partProperties.Remove(partProperty)
            End If
            If assemblyProperty IsNot Nothing Then
                assemblyProperties.Remove(assemblyProperty)
            End If
        Next


        drawingProperties = drawingPropertiesPage.SortedProperties

        ' Without this clear, every re-activation would add another four groups.
        Me._groups.Clear()
        Me._modelGroup = New UiGroupPresenter(Me)
        Me._modelGroup.Header = "Model properties"
        ' Only the model group starts visible. The other three are added hidden.
        Me._modelGroup.IsVisible = True
        Me._groups.Add(Me._modelGroup)
        ' Fill runs after the group is added, so the elements appear in a group that is already in
        ' Groups.
        Me._modelGroup.Fill(modelProperties)


        Me._partGroup = New UiGroupPresenter(Me)
        Me._partGroup.Header = "Part properties"
        Me._partGroup.IsVisible = False
        Me._groups.Add(Me._partGroup)
        Me._partGroup.Fill(partProperties)

        Me._assemblyGroup = New UiGroupPresenter(Me)
        Me._assemblyGroup.Header = "Assembly properties"
        Me._assemblyGroup.IsVisible = False
        Me._groups.Add(Me._assemblyGroup)
        Me._assemblyGroup.Fill(assemblyProperties)


        Me._drawingGroup = New UiGroupPresenter(Me)
        Me._drawingGroup.Header = "Drawing properties"
        Me._drawingGroup.IsVisible = False
        Me._groups.Add(Me._drawingGroup)
        Me._drawingGroup.Fill(drawingProperties)
    End Sub

    Public ReadOnly Property Groups As ObservableCollection(Of UiGroupPresenter)
        Get
            Return Me._groups
        End Get
    End Property
End Class
End Namespace
