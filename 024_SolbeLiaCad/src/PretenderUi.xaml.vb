''' <summary>
''' Code-behind class for a XAML view; it declares no members of its own.
''' </summary>
Public Class PretenderUi

End Class
