Imports Microsoft.Win32
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.SolidWorks.AddIn
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>
''' The host's side of an add-in's life: registration, connecting with the version check, the
''' callbacks a click calls and the host going away. The stand-in's revision is shared, so these
''' run one after another in one class.
''' </summary>
Public Class AddinBaseTests

    Private Shared Function Connect(revision As String) As TestAddin
        SldWorks.StandInRevision = revision
        Dim addin As New TestAddin()
        addin.ConnectToSW(New SldWorks(), 7)
        Return addin
    End Function

    <Fact>
    Public Sub RegisterWritesTheHostKeysAndUnregisterRemovesThem()
        Dim guid = "{" & GetType(TestAddin).GUID.ToString() & "}"
        AddinBase.RegisterFunction(GetType(TestAddin))
        Try
            Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\SolidWorks\Addins\" & guid)
                Assert.Equal("Test add-in", key.GetValue("Title"))
                Assert.Equal("Add-in of the tests", key.GetValue("Description"))
            End Using
            Using key = Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & guid)
                Assert.Equal(1, key.GetValue(Nothing))
            End Using
        Finally
            AddinBase.UnregisterFunction(GetType(TestAddin))
        End Try
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\SolidWorks\Addins\" & guid))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & guid))
    End Sub

    <Fact>
    Public Sub ConnectBuildsTheMenuWhoseCallbacksRunTheCommand()
        Dim addin = Connect("32.1.0")
        Assert.Empty(addin.Exceptions)

        ' The host calls the callbacks named at registration on the add-in object.
        Assert.Equal(CInt(CommandItemState.Enabled), CallByName(addin, "TestAddIn_Export_Enable", CallType.Method))
        CallByName(addin, "TestAddIn_Export_Invoke", CallType.Method)
        Assert.Equal(1, addin.Application.Export.Runs)

        Assert.True(addin.DisconnectFromSW())
        Assert.True(addin.Terminated)
        Assert.Null(addin.CommandManager)
    End Sub

    <Theory>
    <InlineData("18.5.0", "19.0", Nothing)>
    <InlineData("32.1.0", "19.0", "31.9")>
    Public Sub ConnectRefusesAHostOutsideTheSupportedVersions(revision As String, minimum As String, maximum As String)
        Dim addin As New TestAddin With {.Minimum = New Version(minimum), .Maximum = If(maximum Is Nothing, Nothing, New Version(maximum))}
        SldWorks.StandInRevision = revision

        Assert.False(addin.ConnectToSW(New SldWorks(), 7))

        Assert.IsType(Of IncompatibilityException)(Assert.Single(addin.Exceptions))
        Assert.Null(addin.Application)
        Assert.Null(addin.CommandManager)
    End Sub

    <Fact>
    Public Sub HostExitRaisesClosing()
        Dim addin = Connect("32.1.0")
        Dim closing As Integer
        AddHandler addin.Closing, Sub() closing += 1

        addin.SolidWorks.ExitApp()

        Assert.Equal(1, closing)
        addin.DisconnectFromSW()
    End Sub

End Class
