Imports SolbeLia.Library
Imports Xunit

Public Class EncryptionTests

    <Fact>
    Public Sub StoredSecretDecryptsToTheOriginal()
        Dim stored = Encryption.EncryptString("p@ss wörd")
        Assert.DoesNotContain("p@ss", stored)
        Assert.Equal("p@ss wörd", Encryption.DecryptString(stored))

        Dim secure = Encryption.DecryptSecureString(Encryption.EncryptSecureString(Encryption.ToSecureString("s3cret")))
        Assert.Equal("s3cret", Encryption.FromSecureString(secure))
    End Sub

    <Fact>
    Public Sub TamperedSecretDoesNotDecrypt()
        Dim stored = Encryption.EncryptString("secret")
        Dim bytes = Convert.FromBase64String(stored)
        Array.Resize(bytes, bytes.Length - 1)
        Assert.ThrowsAny(Of Exception)(Function() Encryption.DecryptString(Convert.ToBase64String(bytes)))
    End Sub

End Class
