' Registers the third-party component licenses once per process, guarded by a module-level flag.
Imports System.Windows

Module Licenses


    Private _licensesRegistered As Boolean = False

    Sub RegisterLicenses()
        If _licensesRegistered = False Then
            Syncfusion.Licensing.SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")

            Try
                ' A failure here is treated as an earlier registration and only traced, and the
                ' flag is still set afterwards.
                QuaneniaSoftware.Products.QuaneniaLicenseManager.RegisterLicense("Example Licensee", "YOUR-QUANENIA-LICENSE-KEY")
            Catch ex As Exception
                Trace.TraceInformation("QuaneNia licenses are already activated.")
            End Try
            _licensesRegistered = True
        End If
    End Sub


End Module
