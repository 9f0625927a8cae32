' Markup extension that gives the target property a new RunConfiguratorCommand instead of a
' binding. The command is built for the target FrameworkElement and the base class's CanExecute
' value, and Nothing is returned wherever no FrameworkElement target exists.
Imports System.Windows
Imports System.Windows.Markup


Public Class RunConfiguratorExtension
  Inherits CommandExtension

  Public Sub New()

  End Sub

  Public Sub New(ByVal canExecute As String)
    MyBase.New(canExecute, False)
  End Sub

  Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
    Dim targetProvier As IProvideValueTarget = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

    If targetProvier Is Nothing Then
      Return Nothing
    End If

    Dim targetObject As FrameworkElement = TryCast(targetProvier.TargetObject, FrameworkElement)

    If targetObject Is Nothing Then
      Return Nothing
    End If

    Return New RunConfiguratorCommand(targetObject, Me.CanExecute)
  End Function

End Class
