Imports System.IO
Imports SolbeLia.ObveVik
Imports Xunit

Public Class FileNameTests

    Private Shared Function ModeOn(host As DocumentJobsHost, part As String) As PropertiesMode
        Dim errors, warnings As Integer
        host.SolidWorks.OpenDoc6(part, 1, 0, "", errors, warnings)
        host.Application.ActivatePropertiesMode(host.Application.Profile.Root.FindChildren(Of PropertiesModeSection)().Single(), Nothing)
        host.Application.RunPendingTasks()
        Return DirectCast(host.Application.ActiveMode, PropertiesMode)
    End Function

    Private Shared Function NewPart(description As String) As String
        Dim part = Path.Combine(DocumentJobsHost.NewFolder(), "Bracket.SLDPRT")
        File.WriteAllText(part, <StandInDocument type="1">
                                    <Property name="Description" type="30" value=<%= description %>/>
                                    <Property name="PartNo" type="30" value="100-001"/>
                                </StandInDocument>.ToString())
        Return part
    End Function

    ' A new file name from the profile's definition: the variables' values joined by the separator, the definition's
    ' character replacements applied, the document's extension added.
    <Fact>
    Public Sub GenerateAFileNameFromTheProfilesDefinition()
        Dim host = DocumentJobsHost.WithProfile()
        Dim mode = ModeOn(host, NewPart("Bracket, welded"))
        Dim definition = host.Application.Profile.Root.FileNames.FindChildren(Of FileNameDefinitionSection)().Single()

        Dim result = mode.GenerateFileName(mode.SelectedItem, True, False, definition, Nothing, Nothing, Nothing, Nothing)

        Assert.Equal("100-001-Bracket_ welded.SLDPRT", result.FileName)
    End Sub

    ' A separator waits for a value after it: with the description empty, no trailing "-" is left.
    <Fact>
    Public Sub ASeparatorBeforeAnEmptyValueIsDropped()
        Dim host = DocumentJobsHost.WithProfile()
        Dim mode = ModeOn(host, NewPart(""))
        Dim definition = host.Application.Profile.Root.FileNames.FindChildren(Of FileNameDefinitionSection)().Single()

        Assert.Equal("100-001", mode.GenerateFileName(mode.SelectedItem, False, False, definition, Nothing, Nothing, Nothing, Nothing).FileName)
    End Sub

End Class
