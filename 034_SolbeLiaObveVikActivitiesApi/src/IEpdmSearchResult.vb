''' <summary>
''' One search hit, which may be a file or a folder. It carries the id, parent folder id, version,
''' path, state name, lock user, computer and path, file size and date.
''' </summary>
Public Interface IEpdmSearchResult
    ReadOnly Property Id As Integer
    ReadOnly Property ParentFolderId As Integer
    ReadOnly Property IsFile As Boolean
    ReadOnly Property IsFolder As Boolean
    ReadOnly Property Version As Integer
    ReadOnly Property Path As String
    ReadOnly Property StateName As String
    ReadOnly Property LockedByUserName As String
    ReadOnly Property LockedOnComputer As String
    ReadOnly Property LockPath As String
    ReadOnly Property FileSize As Integer
    ''' <summary>
    ''' FileDate is typed Object, so callers must cast it or test its runtime type.
    ''' </summary>
    ReadOnly Property FileDate As Object

End Interface
