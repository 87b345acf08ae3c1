Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' The program's link to its server.
''' </summary>
Public Class NETCC

    Public Class _HTTP_BRIDGE

        ''' <summary>
        ''' POSTs POST_DATA (a body built with NETRC.HttpParams.REF_ADD_PARAMETER) to URL and
        ''' returns at once. When NONCE_URL is not blank, POST_DATA is first POSTed there and the
        ''' one-use nonce of its answer (DATA[0].NONCE) is sent with the request as PARAM_NONCE.
        ''' CALLBACK then gets (body, Nothing, map) or, on a transport error or timeout,
        ''' ("", the exception, Nothing): on PARENT_FORM's thread when a form is given, on a
        ''' worker thread when it is Nothing. The map holds the response's top-level scalar keys
        ''' and VAR_TOTAL_RECORD = the records in its DATA; it is Nothing when the body is not a
        ''' JSON object.
        ''' </summary>
        Public Shared Sub CUS_SEND_REQUEST(ByVal URL As String, ByVal NONCE_URL As String, ByVal POST_DATA As String,
                                           ByVal CALLBACK As Action(Of String, Exception, Toolkit._ARRAY.MAPPED_ARRAY),
                                           ByVal PARENT_FORM As Form, ByVal TIMEOUT_MS As Long)
            Task.Run(
                Sub()
                    Dim HTTP_RESPONSE As String = ""
                    Dim HTTP_ERR As Exception = Nothing
                    Dim HTTP_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY = Nothing
                    Try
                        Dim REQUEST_DATA As String = POST_DATA
                        If Len(Trim(NONCE_URL)) > 0 Then
                            Dim NONCE As String = CStr(NETRC._JSON.REF_PARSE(CUS_POST(NONCE_URL, POST_DATA, TIMEOUT_MS))("DATA")(0)("NONCE"))
                            If Len(NONCE) = 0 Then Throw New WebException("No nonce in the answer of " & NONCE_URL)
                            REQUEST_DATA = NETRC.HttpParams.REF_ADD_PARAMETER(REQUEST_DATA, "PARAM_NONCE", NONCE, True)
                        End If
                        HTTP_RESPONSE = CUS_POST(URL, REQUEST_DATA, TIMEOUT_MS)
                        HTTP_MAP_ARRAY = CUS_TO_MAPPED_ARRAY(HTTP_RESPONSE)
                    Catch ex As Exception
                        Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                        HTTP_RESPONSE = ""
                        HTTP_ERR = ex
                    End Try
                    Try
                        If PARENT_FORM Is Nothing Then
                            CALLBACK(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY)
                        Else
                            PARENT_FORM.BeginInvoke(CALLBACK, HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY)
                        End If
                    Catch ex As Exception
                        Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    End Try
                End Sub)
        End Sub

        ''' <summary>
        ''' One form POST; the answer's body as text. A status other than 2xx raises WebException.
        ''' </summary>
        Private Shared Function CUS_POST(ByVal URL As String, ByVal POST_DATA As String, ByVal TIMEOUT_MS As Long) As String
            Dim REQUEST_BYTES As Byte() = Encoding.UTF8.GetBytes(If(POST_DATA, ""))
            Dim HTTP_REQUEST As HttpWebRequest = CType(WebRequest.Create(URL), HttpWebRequest)
            HTTP_REQUEST.Method = "POST"
            HTTP_REQUEST.ContentType = "application/x-www-form-urlencoded"
            HTTP_REQUEST.Timeout = CInt(TIMEOUT_MS)
            HTTP_REQUEST.ReadWriteTimeout = CInt(TIMEOUT_MS)
            HTTP_REQUEST.ContentLength = REQUEST_BYTES.Length
            Using REQUEST_STREAM As Stream = HTTP_REQUEST.GetRequestStream()
                REQUEST_STREAM.Write(REQUEST_BYTES, 0, REQUEST_BYTES.Length)
            End Using
            Using HTTP_ANSWER As WebResponse = HTTP_REQUEST.GetResponse()
                Using ANSWER_READER As New StreamReader(HTTP_ANSWER.GetResponseStream(), Encoding.UTF8)
                    Return ANSWER_READER.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The top-level scalar keys of a JSON object body, with VAR_TOTAL_RECORD set from its
        ''' DATA; Nothing when the body is not a JSON object.
        ''' </summary>
        Private Shared Function CUS_TO_MAPPED_ARRAY(ByVal HTTP_RESPONSE As String) As Toolkit._ARRAY.MAPPED_ARRAY
            Dim RESPONSE_OBJECT As JObject
            Try
                RESPONSE_OBJECT = TryCast(NETRC._JSON.REF_PARSE(HTTP_RESPONSE), JObject)
            Catch ex As Newtonsoft.Json.JsonException
                Return Nothing
            End Try
            If RESPONSE_OBJECT Is Nothing Then Return Nothing
            Dim HTTP_MAP_ARRAY As New Toolkit._ARRAY.MAPPED_ARRAY("HTTP_RESPONSE")
            For Each RESPONSE_KEY As JProperty In RESPONSE_OBJECT.Properties()
                If TypeOf RESPONSE_KEY.Value Is JValue Then HTTP_MAP_ARRAY.VAR_ADD(RESPONSE_KEY.Name, CType(RESPONSE_KEY.Value, JValue).Value)
            Next
            Dim RECORDS As JArray = TryCast(RESPONSE_OBJECT("DATA"), JArray)
            If RECORDS IsNot Nothing Then HTTP_MAP_ARRAY.TOTAL_RECORD_COUNT = RECORDS.Count
            Return HTTP_MAP_ARRAY
        End Function

    End Class

End Class
