''' <summary>
''' Base contract giving a section a read-only string Id.
''' </summary>
Public Interface IProfileSection

    ReadOnly Property Id As String

End Interface
