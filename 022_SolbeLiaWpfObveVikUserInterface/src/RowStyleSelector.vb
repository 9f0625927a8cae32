' Holds disabled, enabled and virtual-component row styles, each set from XAML; SelectStyle is not
' overridden here.
Imports System.Windows
Imports System.Windows.Controls

Public Class RowStyleSelector
    Inherits StyleSelector

    Public Property DisabledStyle As Style

    Public Property EnabledStyle As Style

    Public Property VirtualComponentStyle As Style

End Class
