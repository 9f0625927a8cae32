' Stands in for System.Windows.Controls.UserControl of WPF's PresentationFramework where the runtime has no WPF
' (Mono), as a type only: the EPDM add-in's class (090) holds a field of a UserControl type, and Mono loads a class's
' field types with the class. It is also the base of the XAML user controls (see Controls.vb). A WPF control itself
' still can't be shown.
Namespace System.Windows.Controls

    Public Class UserControl
        Inherits ContentControl
    End Class

End Namespace
