' Converts text between plain strings, SecureString and Base64 AES ciphertext, and creates random
' bytes. Every encrypt and decrypt method uses the shared Key and IV and UTF-16 text. As a result,
' only output from EncryptString or EncryptSecureString under the same Key and IV decrypts
' correctly. Plaintext is streamed through a CryptoStream over a MemoryStream.
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text

Public Class Encryption

    Private Shared IV As Byte() = New Byte(15) {} ' Placeholder: supply the 16-byte IV
    Private Shared Key As Byte() = New Byte(31) {} ' Placeholder: supply the 32-byte key

    ''' <summary>
    ''' Null or empty input gives an empty SecureString that is still writable.
    ''' </summary>
    Public Shared Function ToSecureString(value As String) As SecureString
        Dim output As New SecureString
        If Not String.IsNullOrEmpty(value) Then
            For Each c As Char In value
                output.AppendChar(c)
            Next
        End If
        Return output
    End Function 'ToSecureString

    ''' <summary>
    ''' Copies the secret into an unmanaged BSTR to read it back as a normal string, and the Finally
    ''' frees that BSTR even if reading fails.
    ''' </summary>
    Public Shared Function FromSecureString(value As SecureString) As String
        If value Is Nothing OrElse value.Length = 0 Then
            Return String.Empty
        End If

        Dim ptr As IntPtr = IntPtr.Zero
        Try
            ptr = System.Runtime.InteropServices.Marshal.SecureStringToBSTR(value)
            Return System.Runtime.InteropServices.Marshal.PtrToStringBSTR(ptr)
        Finally
            System.Runtime.InteropServices.Marshal.FreeBSTR(ptr)
        End Try
    End Function 'FromSecureString

    ''' <summary>
    ''' A null or empty value still yields one padding block under the default CBC and PKCS7
    ''' settings: 16 bytes, or 24 Base64 characters.
    ''' </summary>
    Public Shared Function EncryptString(value As String) As String
        Using aesAlg As Aes = Aes.Create()
            Using encryptor As ICryptoTransform = aesAlg.CreateEncryptor(Key, IV)
                Using ms As New IO.MemoryStream()
                    Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                        Using writer As New IO.StreamWriter(cs, Encoding.Unicode)
                            writer.Write(value)
                        End Using
                        ' The writer's End Using closes the CryptoStream, which writes the final
                        ' padded block, so the buffer is read only after that; ToArray still works
                        ' on a closed MemoryStream.
                        Return Convert.ToBase64String(ms.ToArray())
                    End Using
                End Using
            End Using
        End Using
    End Function

    Public Shared Function DecryptString(value As String) As String
        Using aesAlg As Aes = Aes.Create()
            Using decryptor As ICryptoTransform = aesAlg.CreateDecryptor(Key, IV)
                ' Invalid Base64 throws FormatException before any decryption, while a wrong Key
                ' or IV or damaged data usually surfaces as a CryptographicException on padding.
                Using ms As New IO.MemoryStream(Convert.FromBase64String(value))
                    Using cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Read)
                        Using reader As New IO.StreamReader(cs, Encoding.Unicode)
                            Return reader.ReadToEnd()
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Function

    Public Shared Function DecryptSecureString(value As String) As SecureString
        Dim output As New SecureString()
        Using aesAlg As Aes = Aes.Create()
            Using decryptor As ICryptoTransform = aesAlg.CreateDecryptor(Key, IV)
                Using ms As New IO.MemoryStream(Convert.FromBase64String(value))
                    Using cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Read)
                        Using reader As New IO.StreamReader(cs, Encoding.Unicode)
                            ' Reads one UTF-16 code unit at a time so the plaintext never sits in
                            ' a managed string; a surrogate pair is appended as its two units.
                            Do Until reader.EndOfStream
                                output.AppendChar(ChrW(reader.Read))
                            Loop
                        End Using
                    End Using
                End Using
            End Using
        End Using
        ' Locked so callers cannot change the decrypted secret.
        output.MakeReadOnly()
        Return output
    End Function

    Public Shared Function EncryptSecureString(value As SecureString) As String
        Using aesAlg As Aes = Aes.Create()
            Using encryptor As ICryptoTransform = aesAlg.CreateEncryptor(Key, IV)
                Using ms As New IO.MemoryStream()
                    Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                        Using writer As New IO.StreamWriter(cs, Encoding.Unicode)
                            ' A value of Nothing makes SecureStringToBSTR throw
                            ' ArgumentNullException, and the BSTR copy is freed in the Finally
                            ' even if the write fails.
                            Dim t As IntPtr = System.Runtime.InteropServices.Marshal.SecureStringToBSTR(value)
                            Try
                                writer.Write(System.Runtime.InteropServices.Marshal.PtrToStringBSTR(t))
                            Finally
                                System.Runtime.InteropServices.Marshal.FreeBSTR(t)
                            End Try
                        End Using
                        Return Convert.ToBase64String(ms.ToArray())
                    End Using
                End Using
            End Using
        End Using
    End Function


    Public Shared Function GetRandomBytes(bits As Integer) As Byte()
        ' Rounds bits up to whole bytes, then subtracts one because VB takes the upper bound: 128
        ' bits gives 16 bytes, 130 gives 17, and 0 gives an empty array.
        Dim retVal As Byte() = New Byte((bits + 7) \ 8 - 1) {}
        ' Fills the array with cryptographically strong random values.
        Dim rng As RandomNumberGenerator = RandomNumberGenerator.Create()
        rng.GetBytes(retVal)
        Return retVal
    End Function

End Class
