Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' Shows a help topic: a fixed topic and anchor, or the topic and anchor the section gives when the
''' command runs.
''' </summary>
Public Class ShowHelpTopicCommand
    Inherits CommandPresenterBase

    Private ReadOnly _getTopic As Func(Of Tuple(Of String, String))

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, topic As String, anchor As String)
        Me.New(serviceContainer, Function() Tuple.Create(topic, anchor))
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, getTopic As Func(Of Tuple(Of String, String)))
        MyBase.New(serviceContainer)
        _getTopic = getTopic
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim helpService = ServiceContainer.GetService(Of IHelpService)()
        If helpService Is Nothing Then Return
        Dim topic = _getTopic()
        If topic Is Nothing Then
            helpService.ShowHelp()
        Else
            helpService.ShowHelp(topic.Item1, topic.Item2)
        End If
    End Sub

End Class
