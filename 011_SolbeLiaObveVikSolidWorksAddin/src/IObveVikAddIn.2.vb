' Dual COM interface for querying the active profile and loading or reloading profiles.
Imports System.Runtime.InteropServices

<Guid("219D62A5-35D6-43E6-A8A0-BF5E887FD108"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface IObveVikAddIn

  Function GetActiveProfileName() As String
  Sub LoadProfile(ByVal fileName As String)
  Sub ReloadProfile()

End Interface
