' Stands in for System.Windows.Controls.UserControl of WPF's PresentationFramework where the runtime has no WPF
' (Mono), as a type only: the EPDM add-in's class (090) holds a field of a UserControl type, and Mono loads a class's
' field types with the class. A WPF control itself still can't be shown.
Namespace System.Windows.Controls

    Public Class UserControl
    End Class

End Namespace
