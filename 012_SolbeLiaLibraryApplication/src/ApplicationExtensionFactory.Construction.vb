Namespace SolbeLia.Library.Application

    Partial Public Class ApplicationExtensionFactory

        Private ReadOnly _extensionRegistryKey As String

        ''' <summary>
        ''' The extensions are read from the subkeys of this HKCU key.
        ''' </summary>
        Public Sub New(extensionRegistryKey As String)
            _extensionRegistryKey = extensionRegistryKey
        End Sub

    End Class

End Namespace
