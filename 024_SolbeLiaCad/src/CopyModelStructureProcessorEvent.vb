''' <summary>
''' Event kinds for copying a model structure; TargetFilesExist shares OverwriteExistingFiles's
''' value, zero.
''' </summary>
Public Enum CopyModelStructureProcessorEvent
    OverwriteExistingFiles
    TargetFilesExist = OverwriteExistingFiles
End Enum
