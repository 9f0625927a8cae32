' ContentControl subclass that adds no members of its own.
Imports System.Windows.Controls

Public Class ModeContainerView
    Inherits ContentControl

End Class
