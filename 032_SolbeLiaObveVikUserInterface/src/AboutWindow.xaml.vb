#Region " Imports "

Imports System.Windows

Imports SolbeLia.Security

#End Region

''' <summary>
''' Shows the product's name, version and copyright from AssemblyInfo and, when a Provider is
''' given, the licence activation for it. Without a Provider no activation is shown.
''' </summary>
Partial Public Class AboutWindow

#Region " Public Properties "

    Public Shared ReadOnly ProviderProperty As DependencyProperty = _
                           DependencyProperty.Register("Provider", GetType(ActivationProvider), GetType(AboutWindow), _
                                                       New FrameworkPropertyMetadata(Nothing))
    Public Property Provider() As ActivationProvider
        Get
            Return DirectCast(Me.GetValue(ProviderProperty), ActivationProvider)
        End Get
        Set(ByVal value As ActivationProvider)
            Me.SetValue(ProviderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AssemblyInfoProperty As DependencyProperty = _
                           DependencyProperty.Register("AssemblyInfo", GetType(ApplicationServices.AssemblyInfo), GetType(AboutWindow), _
                                                       New FrameworkPropertyMetadata(Nothing))
    Public Property AssemblyInfo() As ApplicationServices.AssemblyInfo
        Get
            Return DirectCast(Me.GetValue(AssemblyInfoProperty), ApplicationServices.AssemblyInfo)
        End Get
        Set(ByVal value As ApplicationServices.AssemblyInfo)
            Me.SetValue(AssemblyInfoProperty, value)
        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

#End Region

End Class
