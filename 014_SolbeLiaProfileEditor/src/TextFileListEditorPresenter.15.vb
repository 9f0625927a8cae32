' Loads the text file section for its list editor. TextFileSection.EnsureExists runs on a
' background task first, and the base load starts only when that finishes without error.
Imports SolbeLia.Library
Imports SolbeLia.Library.Data.Settings
Imports SolbeLia.Library.Application
Imports System.ComponentModel.Composition
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Application.Extensibility.Data
Imports SolbeLia.ObveVik.Application.Extensibility
Imports System.ComponentModel.Composition.Hosting
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Application.ApplicationData
Imports SolbeLia.Interfaces

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of TextFileSection)

    ''' <summary>
    ''' Gets doc settings, must derive section even if it is empty
    ''' </summary>
    Public Overrides Async Sub BeginLoadSection()
        ' Once IsLoaded is true, the method does nothing.
        If IsLoaded Then
            Return
        End If
        Try
            Await ApplicationConfigurationsViewModel.BackgroundFactory.StartNew(
                Sub()
                    TextFileSection.EnsureExists()
                End Sub
            )

        Catch ex As System.Exception
            ' An error is only traced, and returning here skips MyBase.BeginLoadSection entirely.
            System.Diagnostics.Trace.TraceError(ex.ToString())
            Return
        End Try
        MyBase.BeginLoadSection()
    End Sub
End Class
