' Provides two ways to reach a help topic. ShowHelpTopicCommand can be created only inside this
' assembly. It keeps one topic and, on execution, looks up an IHelpService in the service
' container and hands it that topic. ShowHelpTopicCommandExtension is a XAML markup extension that
' holds a topic. ConstructorArgument ties its HelpTopic property to the one-argument constructor,
' so XAML can give the topic positionally.
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Markup

Namespace SolbeLia.Library.Application
Public Class ShowHelpTopicCommand
    Inherits CommandPresenterBase

#Region "Constructors"

    Friend Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, helpTopic As String)
        MyBase.New(serviceContainer)
        _helpTopic = helpTopic
        ' The topic is fixed at construction, so nothing can disable the command later.
        Me.CanExecute = True
    End Sub
#End Region
#Region "Properties"

    Private ReadOnly _helpTopic As String

#End Region
#Region "Methods"

    ''' <summary>
    ''' Shows the help topic to the user.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim helpService = ServiceContainer.GetService(Of Interfaces.Application.IHelpService)()
        ' When no help service is registered, the ?. operator skips the call, so execution
        ' completes silently.
        helpService?.ShowHelp(_helpTopic)

    End Sub

#End Region

End Class
Public Class ShowHelpTopicCommandExtension
    Inherits MarkupExtension

#Region "Constructors"

    ''' <summary>
    ''' This parameterless constructor lets XAML create the extension and then set HelpTopic by
    ''' name.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(helpTopic As String)
        _helpTopic = helpTopic
    End Sub
#End Region
#Region "Properties"

    Private _helpTopic As String

    <ConstructorArgument("helpTopic")>
    Public Property HelpTopic As String
        Get
            Return _helpTopic
        End Get
        Set(value As String)
            _helpTopic = value
        End Set
    End Property

#End Region
#Region "Methods"

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Nothing
    End Function

#End Region

End Class
End Namespace
