' Declares a content control that adds no behavior beyond ContentControl.
Imports System.Windows.Controls

Public Class BatchModeDocumentManagerModeView2
    Inherits ContentControl

End Class
