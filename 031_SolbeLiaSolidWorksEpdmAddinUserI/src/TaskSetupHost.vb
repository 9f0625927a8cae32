' Declares an empty class with no members or behaviour.
Imports System.Windows.Controls

Public Class TaskSetupHost


End Class
