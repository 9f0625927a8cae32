Option Strict On
Option Explicit On

''' <summary>
''' This code-behind adds no members; the view's content comes from its markup.
''' </summary>
Public Class SelectedSectionEditor2

End Class
