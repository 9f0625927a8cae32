' XAML markup extension that returns an ActivateLicenseCommand bound to the application's shared
' "ServicePresenter" resource.
Imports System.Windows.Markup

Public Class ActivateLicenseExtension
    Inherits MarkupExtension


    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Dim Command As ActivateLicenseCommand = Nothing
        Try
            Dim ServicePresenter = DirectCast(My.Application.Resources("ServicePresenter"), ServicePresenter)
            Command = New ActivateLicenseCommand(ServicePresenter)
        Catch ex As Exception
        End Try
        ' Returns Nothing if creating the presenter or command throws, because the catch block
        ' swallows the exception.
        Return Command
    End Function

End Class
