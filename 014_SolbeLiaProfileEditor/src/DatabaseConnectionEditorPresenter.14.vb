' Loads the database connection settings section for its editor. BeginLoadSection makes sure the
' section exists on a background task before the base presenter's load runs. ConfirmDeleteItems
' skips the user prompt when nothing is selected.
Imports SolbeLia.Library
Imports SolbeLia.Library.Data.Settings
Imports SolbeLia.Library.Application
Imports System.ComponentModel.Composition
Imports SolbeLia.ObveVik.Application.Extensibility.Data
Imports SolbeLia.ObveVik.Application.Extensibility
Imports System.ComponentModel.Composition.Hosting
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Application.ApplicationData
Imports SolbeLia.Interfaces

''' <summary>
''' Handles the DatabaseConnectionEditorView 
''' </summary>
Public Class DatabaseConnectionEditorPresenter
    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)

    ''' <summary>
    ''' Gets doc settings, must derive section even if it is empty
    ''' </summary>
    Public Overrides Async Sub BeginLoadSection()
        If IsLoaded Then
            Return
        End If
        Try
            ' The Await keeps MyBase.BeginLoadSection from starting until EnsureExists has
            ' finished on the shared background factory.
            Await ApplicationConfigurationsViewModel.BackgroundFactory.StartNew(
                Sub()
                    Data.DatabaseConnectionSection.EnsureExists()
                End Sub
            )

        Catch ex As System.Exception
            ' Any failure is only traced, and the early Return below means the base load never
            ' runs after a failed EnsureExists.
            System.Diagnostics.Trace.TraceError(ex.ToString())
            Return

        End Try
        MyBase.BeginLoadSection()
    End Sub

    Protected Overrides Function ConfirmDeleteItems(items As IEnumerable(Of DatabaseConnectionSectionPresenter)) As Boolean
        ' With zero items it returns True at once, so DeleteConfirmation is never shown for an
        ' empty selection.
        If items.Count = 0 Then
            Return True
        End If
        Return ApplicationConfigurationsViewModel.DeleteConfirmation(items)
    End Function


End Class
