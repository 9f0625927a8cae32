' Lists the four tasks an ActivationWindow can be opened for; Window1 sets one before showing each
' dialog.
Imports System.ServiceProcess
Imports System.Windows
Imports System.Windows.Threading
Imports SolbeLia.Security.ServiceManager.LicenseController
Imports SolbeLia.Security.ServiceManager
Imports SolbeLia.Security.Licenses
Imports SolbeLia.Security.Common

Public Enum ActivationWindowMode
    Activate
    Refresh
    Release
    ServerPort
End Enum
