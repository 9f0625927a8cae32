''' <summary>
''' Registers the licence of the QuaneniaSoftware controls the views use, once, before the first view is built.
''' </summary>
Module Licenses

    Private _licensesRegistered As Boolean = False

    Sub RegisterLicenses()
        If _licensesRegistered = False Then
            Try
                QuaneniaSoftware.Products.QuaneniaLicenseManager.RegisterLicense("Example Licensee", "YOUR-QUANENIA-LICENSE-KEY")
            Catch ex As Exception
                Trace.TraceInformation("QuaneNia licenses are already activated.")
            End Try
            _licensesRegistered = True
        End If
    End Sub

End Module
