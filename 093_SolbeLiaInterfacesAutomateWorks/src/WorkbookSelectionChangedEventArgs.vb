''' <summary>
''' Immutable event data, set once in the constructor. It names the workbook whose selection changed
''' and carries that workbook's new WorkbookSelectionInfo.
''' </summary>
Public Class WorkbookSelectionChangedEventArgs
    Inherits System.EventArgs
    Private ReadOnly _workbookName As String
    Private ReadOnly _newSelection As WorkbookSelectionInfo


    Public Sub New(workbookName As String, newSelection As WorkbookSelectionInfo)
        _newSelection = newSelection
        _workbookName = workbookName
    End Sub

    Public ReadOnly Property WorkbookName As String
        Get
            Return _workbookName
        End Get
    End Property

    Public ReadOnly Property NewSelection As WorkbookSelectionInfo
        Get
            Return _newSelection
        End Get
    End Property
End Class
