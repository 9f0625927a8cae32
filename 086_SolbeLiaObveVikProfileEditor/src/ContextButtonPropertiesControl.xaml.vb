' Code-behind for ContextButtonPropertiesControl, whose class declares no members of its own.
Imports System.Windows
Imports System.Windows.Controls

Public Class ContextButtonPropertiesControl
End Class
