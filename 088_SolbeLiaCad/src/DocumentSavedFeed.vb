' Reports at info level that a document was saved and keeps the old and new file names as given.
' The save-as and save-as-copy feeds build on it and share its message.
Imports System.Diagnostics

Public Class DocumentSavedFeed
    Inherits DocumentFeed

    Private _newFileName As String
    Private _oldFileName As String

    Public Sub New(document As Document, oldFileName As String, newFileName As String)
        MyBase.New(document, "Document was saved.", document, TraceLevel.Info)
        _newFileName = newFileName
        _oldFileName = oldFileName
    End Sub

    Public ReadOnly Property NewFileName As String
        Get
            Return _newFileName
        End Get
    End Property

    Public ReadOnly Property OldFileName As String
        Get
            Return _oldFileName
        End Get
    End Property
End Class
