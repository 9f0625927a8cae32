' Three interface themes: Classic is zero, Light is one and Dark is two.
Namespace SolbeLia.ObveVik
    Public Enum UserInterfaceTheme
        Classic = 0
        Light = 1
        Dark = 2
    End Enum
End Namespace
