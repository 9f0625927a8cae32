''' <summary>
''' Specifies where the application obtains its license.
''' </summary>
Public Enum LicenseSource
    ''' <summary>
    ''' Values are explicit so stored settings keep their meaning. Do not renumber them.
    ''' </summary>
    ActivationServer = 0
    LicenseManager = 1
    LicenseFile = 2
    DigitalRightsManagement = 3
End Enum
