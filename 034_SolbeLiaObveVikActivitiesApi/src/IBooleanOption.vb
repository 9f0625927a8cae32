Public Interface IBooleanOption
    Inherits IValueOption(Of Boolean)
End Interface
