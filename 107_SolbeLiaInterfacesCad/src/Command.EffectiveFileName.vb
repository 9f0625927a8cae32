Partial Public MustInherit Class Command

    ''' <summary>
    ''' The file name a command without name prefix, suffix or directory works on: the name as
    ''' given. DocumentCommand applies its own prefix, suffix and directory.
    ''' </summary>
    Protected Shared Function GetEffectiveFileName(ByVal fileName As String) As String
        Return fileName
    End Function

End Class
