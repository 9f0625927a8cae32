Imports Microsoft.Win32
Imports SolbeLia.SolidWorks.CadSession
Imports Xunit

Public Class WatchDogTests

    ' Before a session starts the watchdog turns off the add-ins that load at startup, and turns the same
    ' ones on again afterwards; an add-in that was off stays off.
    <Fact>
    Public Sub DisableAndReEnableStartupAddins()
        Dim enabledAddin = Guid.NewGuid().ToString("B")
        Dim disabledAddin = Guid.NewGuid().ToString("B")
        Using startup = Registry.CurrentUser.CreateSubKey("Software\SolidWorks\AddInsStartup")
            startup.CreateSubKey(enabledAddin).SetValue(String.Empty, 1, RegistryValueKind.DWord)
            startup.CreateSubKey(disabledAddin).SetValue(String.Empty, 0, RegistryValueKind.DWord)
        End Using
        Try
            Using watchDog As New SolidWorksWatchDog(6000, Nothing)
                Dim disabled = watchDog.DisableAddins().ToList()
                Assert.Contains(enabledAddin, disabled)
                Assert.DoesNotContain(disabledAddin, disabled)
                Assert.Equal(0, StartupValue(enabledAddin))

                watchDog.EnableAddins(disabled)
            End Using
            Assert.Equal(1, StartupValue(enabledAddin))
            Assert.Equal(0, StartupValue(disabledAddin))
        Finally
            Using startup = Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup", True)
                startup.DeleteSubKey(enabledAddin)
                startup.DeleteSubKey(disabledAddin)
            End Using
        End Try
    End Sub

    Private Shared Function StartupValue(addin As String) As Integer
        Using key = Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & addin)
            Return CInt(key.GetValue(String.Empty))
        End Using
    End Function

End Class
