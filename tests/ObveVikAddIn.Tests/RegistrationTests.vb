Imports Microsoft.Win32
Imports SolbeLia.ObveVik.SolidWorksAddin
Imports SolbeLia.SolidWorks.AddIn
Imports Xunit

''' <summary>
''' Registering the ObveVik 6 add-in for COM (regasm calls the add-in's registration functions):
''' SolidWorks finds it under its class id, loads it at start-up, and unregistering removes it.
''' </summary>
Public Class RegistrationTests

    <Fact>
    Public Sub RegisteringTheAddInListsItForSolidWorksAndUnregisteringRemovesIt()
        Dim classId = "{AF2B721A-8CFC-4C3E-B861-6ED0A083CDF6}"
        AddinBase.RegisterFunction(GetType(SwAddin))
        Try
            Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\SolidWorks\Addins\" & classId)
                Assert.Equal("ObveVik 6", key.GetValue("Title"))
            End Using
            Using key = Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & classId)
                Assert.Equal(1, key.GetValue(Nothing))
            End Using
        Finally
            AddinBase.UnregisterFunction(GetType(SwAddin))
        End Try
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\SolidWorks\Addins\" & classId))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & classId))
    End Sub

End Class
