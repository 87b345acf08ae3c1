Imports System.Security.Cryptography
Imports System.Text

Partial Public Class NETRC

    ''' <summary>
    ''' Decrypts the values kept encrypted in the .config file (e.g. CLIENT_ADDRESS,
    ''' CLIENT_USERNAME, CLIENT_PASSWORD). AES-256-CBC with PKCS7 padding; the key is the
    ''' SHA-256 of the UTF-8 key text; the value is Base64 of the 16-byte IV followed by the
    ''' cipher text. README shows how to make one with openssl.
    ''' </summary>
    Public Class RecordCrypto

        ''' <summary>
        ''' A wrong key or a damaged value raises CryptographicException (or FormatException for
        ''' bad Base64); with RAISE_ERROR False the failure is logged and "" is returned instead.
        ''' </summary>
        Public Shared Function REF_AES_DECRYPT(ByVal CIPHER_TEXT As String, ByVal KEY_TEXT As String, Optional ByVal RAISE_ERROR As Boolean = True) As String
            Try
                Dim CIPHER_BYTES As Byte() = Convert.FromBase64String(CIPHER_TEXT)
                Using AES_CIPHER As Aes = Aes.Create()
                    Using KEY_HASH As SHA256 = SHA256.Create()
                        AES_CIPHER.Key = KEY_HASH.ComputeHash(Encoding.UTF8.GetBytes(KEY_TEXT))
                    End Using
                    AES_CIPHER.Mode = CipherMode.CBC
                    AES_CIPHER.Padding = PaddingMode.PKCS7
                    AES_CIPHER.IV = CIPHER_BYTES.Take(16).ToArray()
                    Using AES_DECRYPTOR As ICryptoTransform = AES_CIPHER.CreateDecryptor()
                        Return Encoding.UTF8.GetString(AES_DECRYPTOR.TransformFinalBlock(CIPHER_BYTES, 16, CIPHER_BYTES.Length - 16))
                    End Using
                End Using
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                If RAISE_ERROR Then Throw ex
                Return ""
            End Try
        End Function

    End Class

End Class
