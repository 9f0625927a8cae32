' Prompt option holding a ListOptionItem value and a settable list of items.
Imports System.Collections.Generic

Public Interface IListOption
    Inherits IValueOption(Of ListOptionItem), ICustomListOption

    Property Items As List(Of ListOptionItem)

End Interface
