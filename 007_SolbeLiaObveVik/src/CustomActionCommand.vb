Imports SolbeLia.ObveVik.CustomActions
Imports SolbeLia.ObveVik.Profile

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A custom action of the profile offered as a command of the add-in; it runs as a queued task
    ''' while the licence is valid.
    ''' </summary>
    Public Class CustomActionCommand
        Inherits CustomCommandBase

        Public Sub New(application As Application, section As CustomActionSection)
            MyBase.New(application, section)
            Header = section.DisplayName
            CanExecute = True
        End Sub

        Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean
            Return MyBase.VerifyCanExecute(parameter) AndAlso (Application.License Is Nothing OrElse Application.License.IsValid)
        End Function

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
            Dim definition As New CustomActionReferenceSection(Section.RootSection) With {.CustomAction = DirectCast(Section, CustomActionSection)}
            Dim action As New CustomAction(definition)
            Dim context As New ApplicationExecutionContext(Application, definition)
            Application.EnqueueTask(Sub(token As Threading.CancellationToken)
                                        Try
                                            action.Execute(context, token)
                                        Finally
                                            context.Dispose()
                                        End Try
                                    End Sub, "Run custom action")
        End Sub

    End Class

End Namespace
