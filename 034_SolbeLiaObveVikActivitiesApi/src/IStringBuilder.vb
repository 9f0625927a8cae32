''' <summary>
''' Text sink offering two string-appending methods, Append and AppenLine.
''' </summary>
Public Interface IStringBuilder

    Sub Append(value As String)
    Sub AppenLine(value As String)

End Interface
