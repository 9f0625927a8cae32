Imports System.Linq
Imports System.Reactive.Concurrency
Imports System.Threading.Tasks
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Application.Modes
Imports SolbeLia.ObveVik.Views
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik

    Public Class SelectDrawingsPage
        Inherits ProfileWizardPage

        ''' <summary>
        ''' Rebuilds the criteria list on every activation. Complete stays False unless a
        ''' DocumentSearchCriteriaView receives the list.
        ''' </summary>
        Protected Overrides Async Function OnActivatedAsync() As Task
            ' We stay on this page until the end - it can appear more than once
            Me.Complete = False
            ' Cleared first so an early return leaves no view from an earlier activation.
            Me.View = Nothing

            If Me.Settings Is Nothing Then Return

            Me.Dialog.NextButtonText = Me.Translate("Pages.SelectDrawings.NextButton")

            Dim searchType As DocumentSearchType
            ' Only the two multiple-drawing types search anything. Any other value uses
            ' DocumentSearchType.Nothing.
            Select Case Me.Settings.DrawingConversionType
                Case DrawingConversionType.MultipleDrawingSheets
                    searchType = DocumentSearchType.Drawing
                Case DrawingConversionType.MultipleDrawingViews
                    searchType = DocumentSearchType.DrawingView
                Case Else
                    searchType = DocumentSearchType.Nothing
            End Select


            ' Whether sub-folders are searched comes from the profile settings.
            Dim drawings = Await Me.Wizard.GetDrawingsAsync(searchType, Me.Settings.SearchSubFolders)

            ' Check if we have the category of drawing
            Me.View = Me.Wizard.GetView(Of DocumentSearchCriteria)()

            ' I want to add the drawings to the criteria view
            Dim criteria = (From [next] In drawings Where Not String.IsNullOrEmpty([next].PartNumber) Select Wizard.CreateSearchCriteriaFromFile([next])).ToArray()
            ' Drawings without a part number were skipped. Without this view the criteria are
            ' dropped and the page never completes.
            Dim criteriaView = TryCast(Me.View, DocumentSearchCriteriaView)

            If Not criteriaView Is Nothing Then
                criteriaView.SearchCriteriaCollection.Reset(criteria)
                ' Complete to allow the user to move forwards
                Me.Complete = True
            End If

        End Function

    End Class

End Namespace
