' Stand-in for InteractiveStudios.QlmLicenseLib.ELicenseStatus (Quick License Manager): the status flags the code tests.
<Flags>
Public Enum ELicenseStatus
    EKeyDemo = 4
    EKeyExpired = 64
End Enum
