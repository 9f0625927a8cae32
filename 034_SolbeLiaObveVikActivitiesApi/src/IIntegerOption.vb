Public Interface IIntegerOption
    Inherits IValueOption(Of Integer)
End Interface
