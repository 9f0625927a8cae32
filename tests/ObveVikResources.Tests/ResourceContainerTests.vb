Imports Microsoft.Win32
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Security
Imports Xunit

' The tests share the current user's registry and the RLM library: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ResourceContainerTests

    Private Const ObveVikKey As String = "Software\Garneria Software\ObveVik"

    ''' <summary>
    ''' Job 5: the licence check at start, under either licensing system, is refused by the
    ''' stand-ins (QLM validates nothing, RLM checks nothing out), so the container's licence
    ''' stays invalid.
    ''' </summary>
    <Theory>
    <InlineData(ActivationProviderType.QLM)>
    <InlineData(ActivationProviderType.RLM)>
    Public Sub LicenceCheckAtStartIsRefused(licensing As ActivationProviderType)
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "obvevik-resources-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(root)
        Try
            Using key = Registry.CurrentUser.CreateSubKey(ObveVikKey & "\Security")
                key.SetValue("LicenseFileDirectoryName", root)
                key.SetValue("ActivationServerUrl", "http://127.0.0.1:9/")
            End Using
            ' The licensing system in use is the one whose provider was made last, as the licence window leaves it.
            If licensing = ActivationProviderType.RLM Then
                Dim chosen As New RlmProvider()
            Else
                Dim chosen As New QlmProvider()
            End If
            Dim container As New ResourceContainer()

            container.CheckSecurity()

            Assert.Equal(licensing, ActivationProvider.GlobalProviderType)
            Assert.False(container.IsLicenseValid)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(ObveVikKey, False)
            IO.Directory.Delete(root, True)
        End Try
    End Sub

    ''' <summary>Resources put into one container stay out of another.</summary>
    <Fact>
    Public Sub ResourcesOfOneContainerStayOutOfAnother()
        ' Late bound: the test builds against the WPF stand-in, not the ResourceDictionary the container is built against.
        Dim first As Object = New ResourceContainer()
        Dim second As Object = New ResourceContainer()

        first.Resources.Add("Documents", New Object())

        Assert.False(second.Resources.Contains("Documents"))
    End Sub

End Class
