' Defines enums choosing rows or columns, and file or directory.
Imports System.Windows

Public Enum Editing
    Rows
    Columns
End Enum
Public Enum BrowseFor
    File
    Directory
End Enum
