Imports System.Globalization

Partial Public Class NETRC

    ''' <summary>
    ''' Builds an application/x-www-form-urlencoded request body, one NAME=VALUE pair per call.
    ''' A NAME ending in "[]" may be added once per row; the server reads those as parallel
    ''' arrays, so every row must add each such name once and in the same order.
    ''' </summary>
    Public Class HttpParams

        ''' <summary>
        ''' Returns QUERY with "&amp;NAME=VALUE" appended (no "&amp;" when QUERY is blank). The value
        ''' is percent-encoded unless URL_ENCODE is False. Nothing and DBNull give an empty
        ''' value, a date is written as yyyy-MM-dd HH:mm:ss, and numbers use "." as decimal
        ''' point.
        ''' </summary>
        Public Shared Function REF_ADD_PARAMETER(ByVal QUERY As String, ByVal NAME As String, ByVal VALUE As Object, Optional ByVal URL_ENCODE As Boolean = True) As String
            Dim VALUE_TEXT As String
            If VALUE Is Nothing OrElse IsDBNull(VALUE) Then
                VALUE_TEXT = ""
            ElseIf TypeOf VALUE Is Date Then
                VALUE_TEXT = CDate(VALUE).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Else
                VALUE_TEXT = Convert.ToString(VALUE, CultureInfo.InvariantCulture)
            End If
            If URL_ENCODE Then VALUE_TEXT = UrlEncoding.REF_ENCODE(VALUE_TEXT, 2000)
            If Len(QUERY) > 0 Then Return QUERY & "&" & NAME & "=" & VALUE_TEXT
            Return NAME & "=" & VALUE_TEXT
        End Function

    End Class

End Class
