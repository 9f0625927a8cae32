' Reports that something in a document was renamed, with a source that may differ from the
' document, and keeps the old and new names as given.
Imports System.Diagnostics

Public Class EntityRenamedFeed
    Inherits DocumentFeed


    Private _oldName As String
    Private _newName As String

    Public Sub New(document As Document, source As Object, oldName As String, newName As String)
        MyBase.New(document, "Entity was renamed", source, TraceLevel.Info)
        _oldName = oldName
        _newName = newName
    End Sub

    Public ReadOnly Property OldName As String
        Get
            Return _oldName
        End Get
    End Property

    Public ReadOnly Property NewName As String
        Get
            Return _newName
        End Get
    End Property
End Class
