''' <summary>
''' Saved-as feed that also records the kind of copy save as a SaveAsCopyType; the old and new file
''' names pass through to the saved feed.
''' </summary>
Public Class DocumentSavedAsCopyFeed
    Inherits DocumentSavedAsFeed


    Private _saveType As SaveAsCopyType

    Public ReadOnly Property SaveType As SaveAsCopyType
        Get
            Return _saveType
        End Get
    End Property


    Public Sub New(document As Document, oldFileName As String, newFileName As String, saveType As SaveAsCopyType)
        MyBase.New(document, oldFileName, newFileName)
        _saveType = saveType
    End Sub
End Class
