' Lets XAML create an activation command tied to the ServicePresenter kept in the application
' resources.
Imports System.Windows

Public Class AddActivationKeyExtension
    Inherits System.Windows.Markup.MarkupExtension

    Public Sub New()
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim command As AddActivationKeyCommand = Nothing
        ' If that resource is missing or is of another type, the exception is caught and Nothing
        ' is returned.
        Try
            Dim presenter As ServicePresenter = CType(My.Application.Resources("ServicePresenter"), ServicePresenter)
            command = New AddActivationKeyCommand(presenter)
        Catch ex As Exception
        End Try
        Return command
    End Function
End Class
