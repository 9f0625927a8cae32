' Stands in for System.Windows.Data.IValueConverter of WPF's PresentationFramework where the runtime has no WPF (Mono),
' as a type only: ObveVik's toggle variable type (009 ToggleVariableTypeSection) is also a value converter, and Mono
' loads a class's interfaces with the class, so the profile's variable model could not load without it.
Namespace System.Windows.Data

    Public Interface IValueConverter
        Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
    End Interface

End Namespace

' Stands in for System.Windows.WindowState of WPF's PresentationFramework (Mono), as the state IUserInterface (041) names,
' so the add-in's task pane (055 TaskPaneUserInterface) loads.
Namespace System.Windows

    Public Enum WindowState
        Normal = 0
        Minimized = 1
        Maximized = 2
    End Enum

End Namespace
