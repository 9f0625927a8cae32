Imports System.Collections.Generic
Imports System.IO
Imports SolbeLia.Library.Controls
Imports SolbeLia.ObveVik.Activities.Api
Imports Xunit

Public Class FileSettingTests

    ''' <summary>
    ''' The prompt dialog's file browser writes the chosen file into the setting through
    ''' IFileOption; a path differing only in case is no change.
    ''' </summary>
    <Fact>
    Public Sub ChosenFileIsStoredAndCaseOnlyChangeIsIgnored()
        Dim setting As New FileSetting With {.Key = "Input", .Prompt = "File"}
        Dim changes As New List(Of String)
        AddHandler setting.PropertyChanged, Sub(s, e) changes.Add(e.PropertyName)
        Dim first As New FileInfo(Path.Combine(Path.GetTempPath(), "Part.SLDPRT"))

        Dim promptOption As IFileOption = setting
        promptOption.Value = first
        setting.Value = New FileInfo(first.FullName.ToLowerInvariant())

        Assert.Same(first, promptOption.Value)
        Assert.Equal(New String() {"Value"}, changes.ToArray())
    End Sub

End Class
