Imports System.IO
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Shows the help: the online pages (the link with the topic and the anchor added) or the compiled
''' help file.
''' </summary>
Public Class HelpService
    Implements IHelpService

    Private ReadOnly _helpFileName As String
    Private ReadOnly _onlineLink As String

    Public Sub New(helpFileName As String, onlineLink As String, useOnlineHelp As Boolean)
        _helpFileName = helpFileName
        _onlineLink = onlineLink
        Me.UseOnlineHelp = useOnlineHelp
    End Sub

    Public Property UseOnlineHelp As Boolean Implements IHelpService.UseOnlineHelp

    Public Sub ShowHelp() Implements IHelpService.ShowHelp
        ShowHelp(Nothing, Nothing)
    End Sub

    Public Sub ShowHelp(topic As String) Implements IHelpService.ShowHelp
        ShowHelp(topic, Nothing)
    End Sub

    Public Sub ShowHelp(topic As String, anchor As String) Implements IHelpService.ShowHelp
        If UseOnlineHelp Then
            Dim link = _onlineLink & topic
            If Not String.IsNullOrEmpty(anchor) Then link &= "#" & anchor
            Process.Start(link)
        ElseIf File.Exists(_helpFileName) Then
            If String.IsNullOrEmpty(topic) Then
                System.Windows.Forms.Help.ShowHelp(Nothing, _helpFileName)
            Else
                System.Windows.Forms.Help.ShowHelp(Nothing, _helpFileName, System.Windows.Forms.HelpNavigator.Topic,
                                                   If(String.IsNullOrEmpty(anchor), topic, $"{topic}#{anchor}"))
            End If
        End If
    End Sub

End Class
