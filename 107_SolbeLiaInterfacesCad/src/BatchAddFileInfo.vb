''' <summary>
''' Pairs a source path relative to the store with a target path in the local working directory.
''' </summary>
Public Class BatchAddFileInfo

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the source file path relative to the Spotcheck store.
    ''' </summary>
    Public Property SourcePath As String

    ''' <summary>
    ''' Gets or sets the target path inside the local working directory.
    ''' </summary>
    Public Property TargetPath As String

#End Region

End Class
