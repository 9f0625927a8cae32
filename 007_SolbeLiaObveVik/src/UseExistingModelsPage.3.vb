Imports System.Linq
Imports System.Threading.Tasks
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Views
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik

    Public Class UseExistingModelsPage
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

            Me.Dialog.NextButtonText = Me.Translate("Pages.UseExistingParts.NextButton")

            ' Get the foldered that the user has selected to contain a cad document to be used
            ' To explore / create a construction. These should be part documents
            ' Also they can be parts that already have constructions - when they are opened 
            ' We should jump streight into construction mode.

            ' So, first find all the parts that are immidiate childern of the 
            Dim searchType As DocumentSearchType
            ' Or combines the flags, so a parts search also matches Construction documents. Any
            ' other model type searches nothing.
            Select Case Me.Settings.ConstructionModelType
                Case ConstructionModelType.MultipleParts
                    searchType = DocumentSearchType.Part Or DocumentSearchType.Construction
                Case ConstructionModelType.MultipleAssemblies
                    searchType = DocumentSearchType.Assembly
                Case Else
                    searchType = DocumentSearchType.Nothing
            End Select


            ' Sub-folders are never searched here, whatever the settings hold.
            Dim drawings = Await Me.Wizard.GetDrawingsAsync(searchType, False)

            ' Check if we have the category of drawing
            Me.View = Me.Wizard.GetView(Of DocumentSearchCriteria)()

            ' I want to add the drawings to the criteria view
            Dim criteria = (From [next] In drawings Where Not String.IsNullOrEmpty([next].PartNumber) Select Wizard.CreateSearchCriteriaFromFile([next])).ToArray()
            ' Documents without a part number were skipped. Without this view the page never
            ' completes.
            Dim criteriaView = TryCast(Me.View, DocumentSearchCriteriaView)

            If Not criteriaView Is Nothing Then
                criteriaView.SearchCriteriaCollection.Reset(criteria)

                ' Complete to allow the user to move forwards
                Me.Complete = True
            End If


        End Function

    End Class

End Namespace
