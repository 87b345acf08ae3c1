Partial Public Class NETRC

    ''' <summary>
    ''' Percent-encoding of text (RFC 3986: everything but letters, digits and "-._~" is
    ''' encoded, a space as %20), so that "&amp;" and "=" never appear raw in a key=value text.
    ''' </summary>
    Public Class UrlEncoding

        ''' <summary>
        ''' Encodes the text MAX_CHUNK_LENGTH characters at a time, since Uri.EscapeDataString
        ''' refuses very long text on some frameworks. Nothing gives "".
        ''' </summary>
        Public Shared Function REF_ENCODE(ByVal PLAIN_TEXT As String, Optional ByVal MAX_CHUNK_LENGTH As Integer = 2000) As String
            If PLAIN_TEXT Is Nothing Then Return ""
            Dim ENCODED_TEXT As New System.Text.StringBuilder
            Dim CHUNK_START As Integer = 0
            Dim CHUNK_LENGTH As Integer
            While CHUNK_START < PLAIN_TEXT.Length
                CHUNK_LENGTH = Math.Min(MAX_CHUNK_LENGTH, PLAIN_TEXT.Length - CHUNK_START)
                ' A surrogate pair is never split between two chunks.
                If Char.IsHighSurrogate(PLAIN_TEXT(CHUNK_START + CHUNK_LENGTH - 1)) AndAlso CHUNK_START + CHUNK_LENGTH < PLAIN_TEXT.Length Then CHUNK_LENGTH += 1
                ENCODED_TEXT.Append(Uri.EscapeDataString(PLAIN_TEXT.Substring(CHUNK_START, CHUNK_LENGTH)))
                CHUNK_START += CHUNK_LENGTH
            End While
            Return ENCODED_TEXT.ToString
        End Function

        ''' <summary>
        ''' Decodes %XX sequences. Nothing gives "".
        ''' </summary>
        Public Shared Function REF_DECODE(ByVal ENCODED_TEXT As String) As String
            If ENCODED_TEXT Is Nothing Then Return ""
            Return Uri.UnescapeDataString(ENCODED_TEXT)
        End Function

    End Class

End Class
