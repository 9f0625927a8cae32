Imports System.Windows.Forms
Imports SolbeLia.EnterpriseLibrary.WorkgroupManagement
Imports SolbeLia.Library.Cad
Imports SolbeLia.Library.Cad.SketchPlane
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Library.Controls
Imports SolbeLia.Library.Sketching
Imports SolbeLia.ObveVik.Settings.SettingsTypes
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Profile.ProfileTypes
Imports SolbeLia.ObveVik.Partner.Api

Namespace SolbeLia.ObveVik

    Partial Public Class SelectDrawingsPage
        Inherits ProfileWizardPage
    End Class
End Namespace
