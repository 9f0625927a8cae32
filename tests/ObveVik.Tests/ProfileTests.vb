Imports System.IO
Imports SolbeLia.Library.Xml
Imports SolbeLia.ObveVik
Imports Xunit

Public Class ProfileTests

    Friend Shared Function DataFile(name As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(ProfileTests).Assembly.Location), "Data", name)
    End Function

    Friend Shared Function CreateApplication() As SolbeLia.ObveVik.Application
        Dim host As New ProfileJobsHost()
        host.Application = New SolbeLia.ObveVik.Application(host)
        Return host.Application
    End Function

    <Fact>
    Public Sub ActivateProfile_LoadsTheSampleIntoTheModel()
        Dim app = CreateApplication()
        app.ActivateProfile(DataFile("Sample.cwpx"), False, False)

        Assert.Equal("Sample.cwpx", app.Profile.FileName)
        Dim mode = app.Profile.Root.Modes.FindChildren(Of ModeSection)().Single()
        Assert.Equal("Properties", mode.Name)
    End Sub

    <Fact>
    Public Sub ActivateProfile_ConvertsAnOlderVersion()
        Assert.Equal(New Version(5, 10, 0), Profile.GetProfileVersion(DataFile("Sample.5.10.0.cwpx")))
        Dim app = CreateApplication()
        app.ActivateProfile(DataFile("Sample.5.10.0.cwpx"), False, False)

        Assert.Equal("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd", app.Profile.DocumentElement.Name.NamespaceName)
        Assert.Equal("Properties", app.Profile.Root.Modes.FindChildren(Of ModeSection)().Single().Name)
    End Sub

    <Fact>
    Public Sub ActivateProfile_RefusesAMalformedProfileAndKeepsTheActiveOne()
        Dim app = CreateApplication()
        app.ActivateProfile(DataFile("Sample.cwpx"), False, False)
        Dim active = app.Profile

        Dim ex = Assert.Throws(Of UnknownDocumentException)(Sub() app.ActivateProfile(DataFile("Malformed.cwpx"), False, False))
        Assert.Equal(2, ex.Errors.Count)
        Assert.Same(active, app.Profile)
    End Sub

    Private Shared Function SettingsGroupName(id As String) As String
        Dim app = CreateApplication()
        app.ActivateProfile(DataFile("Settings.cwpx"), False, False)
        Return app.Profile.Root.Variables.FindChildren(Of UserVariableGroupSection)().Single(Function(g) g.Id = id).Name
    End Function

    <Fact>
    Public Sub ActivateProfile_FillsInAFeatureSettingAlsoWhereItIsFormatted()
        Assert.Equal("Metric True, imperial False", SettingsGroupName("7f000000-0000-0000-0000-000000001002"))
    End Sub

    <Fact>
    Public Sub ActivateProfile_KeepsADollarSignThatStartsNoEnvironmentVariable()
        Assert.Equal("Cost $5 at 10:30; net", SettingsGroupName("7f000000-0000-0000-0000-000000001003"))
    End Sub

    ''' <summary>
    ''' An older profile whose embedded list database can't be read is refused, so its list rows aren't cleared away.
    ''' </summary>
    <Fact>
    Public Sub ActivateProfile_RefusesAProfileWhoseListDatabaseCannotBeRead()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cwpx")
        IO.File.WriteAllText(file, IO.File.ReadAllText(DataFile("Sample.cwpx")).Replace("<cw:Data />",
            "<cw:ProfileDataSource><cw:List Id=""g1"" Name=""Grades""><cw:Column Id=""c1"" Name=""Code"" /></cw:List></cw:ProfileDataSource>" &
            "<cw:Data>" & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("This file is no database at all.")) & "</cw:Data>"))
        Dim app = CreateApplication()
        app.ActivateProfile(DataFile("Sample.cwpx"), False, False)
        Dim active = app.Profile

        Assert.Throws(Of System.Data.SQLite.SQLiteException)(Sub() app.ActivateProfile(file, False, False))
        Assert.Same(active, app.Profile)
    End Sub

    ''' <summary>
    ''' A validation through an activity keeps the activity it names when the profile is saved and read again.
    ''' </summary>
    <Fact>
    Public Sub AValidationThroughAnActivityKeepsItsActivityOverASave()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cwpx")
        IO.File.Copy(DataFile(Path.Combine("DocumentJobs", "Validation.cwpx")), file)
        Dim app = CreateApplication()
        app.ActivateProfile(file, False, False)
        Dim validation = app.Profile.Root.FindChildren(Of VariableValidationSection)().Single()
        validation.Type = New ActivityValidationValidationType(validation) With {.ActivityRef = "7a000000-0000-4000-8000-000000003001"}
        app.Profile.Save()

        app.ActivateProfile(file, False, False)
        Dim reloaded = app.Profile.Root.FindChildren(Of VariableValidationSection)().Single()
        Assert.Equal("7a000000-0000-4000-8000-000000003001", DirectCast(reloaded.Type, ActivityValidationValidationType).ActivityRef)
    End Sub

    ''' <summary>
    ''' A new temporary target takes an Id of its own, so two variables' values don't share one path.
    ''' </summary>
    <Fact>
    Public Sub NewTemporaryTargetsOfTwoVariablesHaveTheirOwnPaths()
        Dim app = CreateApplication()
        app.ActivateProfile(DataFile("Sample.cwpx"), False, False)
        Dim first = app.Profile.Root.Variables.AllVariables.Single()
        Dim second = first.Parent.AddChild(Of VariableSection)()

        Dim paths = {first, second}.Select(Function(v) v.AddChild(Of TemporaryVariableTargetSection)().ParameterPath).ToArray()

        Assert.NotEqual(paths(0), paths(1))
    End Sub

End Class
