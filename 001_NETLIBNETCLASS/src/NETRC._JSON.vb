Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class NETRC

    ''' <summary>
    ''' Reads typed columns out of server responses. Each text is one JSON object whose "DATA"
    ''' holds the records: {"ERROR_MESSAGE":"","IS_SUCCESS":"TRUE","TOTAL_RECORD":n,"DATA":[{…},…]}.
    ''' Every function returns FIELD_NAME of every record of every text, in order, one entry
    ''' per record, so the arrays of one save stay parallel; a missing, null or blank field
    ''' gives the type's empty value (0, "" or Date.MinValue).
    ''' </summary>
    Public Class _JSON

        Public Shared Function REF_EXTRACT_INT_DATASET(ByVal JSON_OBJECT() As String, ByVal FIELD_NAME As String) As Integer()
            Return REF_EXTRACT_DATASET(Of Integer)(JSON_OBJECT, FIELD_NAME, 0)
        End Function

        Public Shared Function REF_EXTRACT_LONG_DATASET(ByVal JSON_OBJECT() As String, ByVal FIELD_NAME As String) As Long()
            Return REF_EXTRACT_DATASET(Of Long)(JSON_OBJECT, FIELD_NAME, 0L)
        End Function

        Public Shared Function REF_EXTRACT_DOUBLE_DATASET(ByVal JSON_OBJECT() As String, ByVal FIELD_NAME As String) As Double()
            Return REF_EXTRACT_DATASET(Of Double)(JSON_OBJECT, FIELD_NAME, 0.0)
        End Function

        Public Shared Function REF_EXTRACT_STRING_DATASET(ByVal JSON_OBJECT() As String, ByVal FIELD_NAME As String) As String()
            Return REF_EXTRACT_DATASET(Of String)(JSON_OBJECT, FIELD_NAME, "")
        End Function

        Public Shared Function REF_EXTRACT_BYTE_DATASET(ByVal JSON_OBJECT() As String, ByVal FIELD_NAME As String) As Byte()
            Return REF_EXTRACT_DATASET(Of Byte)(JSON_OBJECT, FIELD_NAME, CByte(0))
        End Function

        Public Shared Function REF_EXTRACT_DATETIME_DATASET(ByVal JSON_OBJECT() As String, ByVal FIELD_NAME As String) As Date()
            Return REF_EXTRACT_DATASET(Of Date)(JSON_OBJECT, FIELD_NAME, Date.MinValue)
        End Function

        ''' <summary>
        ''' Parses one text, leaving date-like strings as text. Text that is not JSON raises
        ''' JsonReaderException.
        ''' </summary>
        Friend Shared Function REF_PARSE(ByVal JSON_TEXT As String) As JToken
            Using JSON_READER As New JsonTextReader(New IO.StringReader(JSON_TEXT))
                JSON_READER.DateParseHandling = DateParseHandling.None
                Return JToken.ReadFrom(JSON_READER)
            End Using
        End Function

        Private Shared Function REF_EXTRACT_DATASET(Of T)(ByVal JSON_OBJECT() As String, ByVal FIELD_NAME As String, ByVal EMPTY_VALUE As T) As T()
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(JSON_OBJECT, NameOf(JSON_OBJECT))
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_NAME, NameOf(FIELD_NAME))
            Try
                Dim FIELD_VALUES As New List(Of T)
                For Each JSON_TEXT As String In JSON_OBJECT
                    Dim RECORDS As JToken = REF_PARSE(JSON_TEXT)("DATA")
                    If RECORDS Is Nothing OrElse RECORDS.Type <> JTokenType.Array Then Continue For
                    For Each RECORD As JToken In RECORDS
                        Dim FIELD As JToken = RECORD(FIELD_NAME)
                        If FIELD Is Nothing OrElse FIELD.Type = JTokenType.Null OrElse (FIELD.Type = JTokenType.String AndAlso CStr(FIELD) = "") Then
                            FIELD_VALUES.Add(EMPTY_VALUE)
                        Else
                            FIELD_VALUES.Add(FIELD.ToObject(Of T)())
                        End If
                    Next
                Next
                Return FIELD_VALUES.ToArray()
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

    End Class

End Class
