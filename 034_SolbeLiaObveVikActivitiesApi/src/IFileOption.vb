Public Interface IFileOption
    Inherits IValueOption(Of IO.FileInfo)
End Interface
