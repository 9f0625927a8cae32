' Reports that a save-as dialog was requested for a document, and returns the proposed file name
' unchanged through ProposedFileName.
Imports System.Diagnostics

Public Class DocumentRequestSaveAsDialogFeed
    Inherits DocumentFeed

    Private _proposedFileName As String
    Public Sub New(document As Document, fileName As String)
        MyBase.New(document, "Save as dialog was requested.", document, TraceLevel.Info)
        _proposedFileName = fileName
    End Sub

    Public ReadOnly Property ProposedFileName As String
        Get
            Return _proposedFileName
        End Get
    End Property
End Class
