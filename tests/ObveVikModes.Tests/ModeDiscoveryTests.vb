Imports SolbeLia.ObveVik
Imports Xunit

' This assembly carries modes, as a mode assembly beside the program does.
<Assembly: ModeAssembly()>

''' <summary>A task-pane mode as ModeFactory creates them: marked, with a parameterless constructor.</summary>
<SolbeLia.ObveVik.ModeAttribute()>
Friend Class SampleTaskPaneMode
    Inherits SolbeLia.ObveVik.Mode
End Class

Public Class ModeDiscoveryTests

    <Fact>
    Public Sub GetAvailableModes_CreatesTheMarkedModesOfMarkedAssembliesInTheProgramFolder()
        Dim modes As ModeCollection = ModeFactory.GetAvailableModes()

        Dim key = GetType(SampleTaskPaneMode).FullName
        Assert.True(modes.Contains(key))
        Assert.IsType(Of SampleTaskPaneMode)(modes(key))
        Assert.Contains(key, modes.Keys)
    End Sub

    <Fact>
    Public Sub ModeCollection_ItemAnswersTheFirstModeWithTheIdAndNothingForAnUnknownId()
        Dim first As New SampleTaskPaneMode
        Dim second As New SampleTaskPaneMode
        Dim modes As New ModeCollection(New List(Of Mode) From {first, second})

        Assert.Same(first, modes(GetType(SampleTaskPaneMode).FullName))
        Assert.Null(modes("SolbeLia.ObveVik.NoSuchMode"))
        Assert.False(modes.Contains("SolbeLia.ObveVik.NoSuchMode"))
    End Sub

End Class
