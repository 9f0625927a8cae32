''' <summary>
''' Check-in options are single-bit flags from 1 to 256 that combine with Or; for example,
''' KeepLocked Or RemoveLocalCopy is 3.
''' </summary>
<Flags()> Public Enum PdmCheckInFileFlags
    FailOnRegenerationNeed = 16
    ForceUnlock = 256
    IgnoreCorruptFile = 4
    IgnoreReferences = 128
    IgnoreRefsNotLockedByCaller = 32
    IgnoreRefsOutsideVault = 8
    KeepLocked = 1
    OverwriteLatestVersion = 64
    RemoveLocalCopy = 2
End Enum
