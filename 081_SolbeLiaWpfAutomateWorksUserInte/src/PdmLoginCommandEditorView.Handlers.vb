Imports System.Windows

Partial Public Class PdmLoginCommandEditorView

    ''' <summary>
    ''' The password box can't be bound: what is typed goes to the login step's password.
    ''' </summary>
    Private Sub PasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)
        Dim editor = TryCast(Presenter, SolbeLia.AutomateWorks.PdmLoginCommandEditor)
        If editor IsNot Nothing AndAlso editor.Command.Password <> PasswordBox.Password Then editor.Command.Password = PasswordBox.Password
    End Sub

    ''' <summary>
    ''' A new step's password is shown in the password box.
    ''' </summary>
    Private Sub PdmLoginCommandEditorView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim editor = TryCast(Presenter, SolbeLia.AutomateWorks.PdmLoginCommandEditor)
        If editor IsNot Nothing Then PasswordBox.Password = If(editor.Command.Password, String.Empty)
    End Sub

End Class
