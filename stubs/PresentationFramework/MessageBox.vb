' Stands in for the members of WPF's PresentationFramework that the Excel add-in's ribbon names, where the runtime
' has no WPF (Mono); the License Manager's tests and the older Profile Editor's number-generator controller use it too:
' System.Windows.MessageBox, which writes its notification to the console (the only answer is OK), and
' System.Windows.Window as a type only, so a WPF window itself still can't be shown.
Namespace System.Windows

    Public Enum MessageBoxButton
        OK = 0
        OKCancel = 1
    End Enum

    Public Enum MessageBoxImage
        [Error] = 16
        Information = 64
    End Enum

    Public Enum MessageBoxResult
        OK = 1
        Cancel = 2
    End Enum

    Public NotInheritable Class MessageBox

        Private Sub New()
        End Sub

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
            Console.Error.WriteLine("[{0}] {1}: {2}", icon, caption, messageBoxText)
            Return MessageBoxResult.OK
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Console.Error.WriteLine("{0}: {1}", caption, messageBoxText)
            Return MessageBoxResult.OK
        End Function

        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            Console.Error.WriteLine(messageBoxText)
            Return MessageBoxResult.OK
        End Function

    End Class

    Public Class Window
    End Class

End Namespace
