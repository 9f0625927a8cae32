' Extends StyleSelector with six settable row styles named for row states, adding no selection
' logic of its own.
Imports System.Windows.Controls


Public Class RowStyleSelector2
    Inherits StyleSelector
    Public Property DisabledStyle As Windows.Style
    Public Property EnabledStyle As Windows.Style
    Public Property CheckedStyle As Windows.Style
    Public Property WarningStyle As Windows.Style
    Public Property ErrorStyle As Windows.Style
    Public Property VirtualComponentStyle As Windows.Style

End Class
