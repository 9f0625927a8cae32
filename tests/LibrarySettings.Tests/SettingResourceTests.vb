Imports System.IO
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports SolbeLia.Library.Settings
Imports Xunit
Imports <xmlns:set="http://www.solbelia.com/Schemas/Settings.1.1.0.xsd">

Public Class SettingResourceTests

    <Fact>
    Public Sub RegistryRoundTripKeepsSectionsAndTellsMissingFromEmpty()
        Dim keyName As String = "Software\SolbeLia Tests\" & Guid.NewGuid().ToString("N")
        Try
            Dim written As New SettingResource With {.RegistryKeyName = keyName}
            written.Sections("UserInterface").Settings("Theme").Value = "Dark"
            written.Sections("SoveliaConnector").Sections("Mode1").Settings("Password").Value = String.Empty
            written.WriteToRegistry()

            ' Other parts read these keys directly: section = subkey, setting = value.
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(keyName & "\UserInterface")
                Assert.Equal("Dark", CStr(key.GetValue("Theme")))
            End Using

            Dim read As New SettingResource With {.RegistryKeyName = keyName}
            read.ReadFromRegistry()
            Assert.Equal("Dark", read.Sections("UserInterface").Settings("Theme").Value)
            Dim connector As Section = read.Sections("SoveliaConnector").Sections("Mode1")
            Assert.Equal(String.Empty, connector.Settings("Password").Value)
            Assert.Null(connector.Settings("Username").Value)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(keyName, False)
        End Try
    End Sub

    <Fact>
    Public Sub FileSettingIsSavedOnlyWhenChangedAndLoadsBack()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Try
            Dim resource As New SettingResource()
            Dim setting As Setting = resource.Sections("ActivitySettings").Sections("Cat").Settings("Count")
            setting.Value = "7"
            Assert.True(setting.Root.HasChanges)
            setting.Root.SaveTo(fileName)
            Assert.False(setting.Root.HasChanges)

            Dim loaded As SettingResource = SettingResource.LoadFrom(fileName)
            Assert.False(loaded.HasChanges)
            Assert.Equal(7, loaded.Sections("ActivitySettings").Sections("Cat").Settings("Count").GetValue(Of Integer)(1000))
            Assert.Equal(1000, loaded.Sections("ActivitySettings").Sections("Cat").Settings("Delay").GetValue(Of Integer)(1000))
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub WrapsProfileElementInPlaceInTheSchemaTheReadersExpect()
        Dim profileElement As XElement =
            <ComponentProcessorDefinition>
                <set:SettingResource>
                    <set:Sections>
                        <set:Section Name="General">
                            <set:Settings>
                                <set:Setting Name="LibraryComponentRules">{Folder}=C:\Lib</set:Setting>
                            </set:Settings>
                        </set:Section>
                    </set:Sections>
                </set:SettingResource>
            </ComponentProcessorDefinition>

        Dim resource As New SettingResource(profileElement.<set:SettingResource>.First())
        Assert.Equal("{Folder}=C:\Lib", resource.Sections("General").Settings("LibraryComponentRules").Value)

        resource.Sections("General").Settings("SpecialAttributes").Value = "A;B"
        Dim stored = From s In profileElement.<set:SettingResource>.<set:Sections>.<set:Section>.<set:Settings>.<set:Setting>
                     Where s.@Name = "SpecialAttributes" Select s.Value
        Assert.Equal("A;B", stored.Single())
        Assert.Equal(1, profileElement.<set:SettingResource>.<set:Sections>.<set:Section>.Count())
    End Sub

End Class
