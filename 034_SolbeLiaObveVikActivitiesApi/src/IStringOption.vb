Public Interface IStringOption
    Inherits IValueOption(Of String)
End Interface
