Partial Public Class NETRC
    ''' <summary>
    ''' Password hashing: a stored hash is the SHA-256 of the UTF-8 password, as hex text.
    ''' </summary>
    Public Class _HASH
        ''' <summary>
        ''' True when the SHA-256 hex of PLAIN_PASSWORD equals PASSWORD_HASH, ignoring case.
        ''' </summary>
        Public Shared Function REF_PASSWORD_VERIFY(ByVal PLAIN_PASSWORD As String, ByVal PASSWORD_HASH As String) As Boolean
            Using SHA As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                Dim HASH_BYTES() As Byte = SHA.ComputeHash(System.Text.Encoding.UTF8.GetBytes(If(PLAIN_PASSWORD, "")))
                Return String.Equals(BitConverter.ToString(HASH_BYTES).Replace("-", ""), PASSWORD_HASH, StringComparison.OrdinalIgnoreCase)
            End Using
        End Function
    End Class
End Class
