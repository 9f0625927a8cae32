Public Interface IDirectoryOption
    Inherits IValueOption(Of IO.DirectoryInfo)
End Interface
