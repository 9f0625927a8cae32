''' <summary>
''' Event data carrying the names of the previously active and the newly active document. Both are
''' fixed at construction and exposed read-only, and neither is checked for Nothing.
''' </summary>
Public Class ActiveDocChangedEventArgs : Inherits EventArgs
    Private ReadOnly _oldActiveDocName As String
    Private ReadOnly _newActiveDocName As String

    Public Sub New(ByVal oldActiveDocName As String, ByVal newActiveDocName As String)
        Me._oldActiveDocName = oldActiveDocName
        Me._newActiveDocName = newActiveDocName
    End Sub

    Public ReadOnly Property OldActiveDocName As String
        Get
            Return Me._oldActiveDocName
        End Get
    End Property

    Public ReadOnly Property NewActiveDocName As String
        Get
            Return Me._newActiveDocName
        End Get
    End Property

End Class
