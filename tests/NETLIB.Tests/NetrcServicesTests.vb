Imports System.Net
Imports System.Security.Cryptography
Imports System.Threading

' Config, crypto, HTTP and JSON jobs of NETRC and NETCC, as 002 drives them. The HTTP tests
' answer from a loopback HttpListener of their own.
Public Class NetrcServicesTests

    Private Const SERVER_URL_ENCRYPTED As String = "5xwQuIAarpe+x7/4UtYfn9dsWUxUYacOYn4eAjF4nDSn9yggeMf6psevMm7vSvhV"

    ' Answers /nonce with a nonce record, /plain with text, and anything else with a response
    ' page of two records that echoes the request body in ECHO.
    Private Shared Function StartServer(ByRef url As String) As HttpListener
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start() : Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port : probe.Stop()
        url = "http://127.0.0.1:" & port
        Dim l As New HttpListener
        l.Prefixes.Add(url & "/")
        l.Start()
        Task.Run(Sub()
                     While l.IsListening
                         Dim c As HttpListenerContext
                         Try : c = l.GetContext() : Catch : Return : End Try
                         Dim body = New IO.StreamReader(c.Request.InputStream).ReadToEnd()
                         Dim answer As String
                         If c.Request.Url.AbsolutePath = "/nonce" Then
                             answer = "{""ERROR_MESSAGE"":"""",""IS_SUCCESS"":""TRUE"",""TOTAL_RECORD"":1,""DATA"":[{""NONCE"":""N-42""}]}"
                         ElseIf c.Request.Url.AbsolutePath = "/plain" Then
                             answer = "not json"
                         Else
                             answer = "{""ERROR_MESSAGE"":"""",""IS_SUCCESS"":""TRUE"",""TOTAL_RECORD"":7,""ECHO"":" & Newtonsoft.Json.JsonConvert.ToString(body) & ",""DATA"":[{""ID"":1},{""ID"":2}]}"
                         End If
                         Dim bytes = Text.Encoding.UTF8.GetBytes(answer)
                         c.Response.OutputStream.Write(bytes, 0, bytes.Length)
                         c.Response.Close()
                     End While
                 End Sub)
        Return l
    End Function

    ' Sends on a worker thread (no form) and waits for the callback.
    Private Shared Function Send(url As String, nonceUrl As String, body As String) As Tuple(Of String, Exception, Toolkit._ARRAY.MAPPED_ARRAY, Integer)
        Dim result As Tuple(Of String, Exception, Toolkit._ARRAY.MAPPED_ARRAY, Integer) = Nothing
        Dim done As New ManualResetEventSlim
        NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(url, nonceUrl, body,
            Sub(r, e, m)
                result = Tuple.Create(r, e, m, Thread.CurrentThread.ManagedThreadId)
                done.Set()
            End Sub, Nothing, 5000)
        Assert.True(done.Wait(15000), "callback never came")
        Return result
    End Function

    <Fact>
    Public Sub Config_ReadsSettingsAndSqlConnection()
        Assert.Equal("127.0.0.1", NETRC.AppConfig.REF_READ_APPCONFIG("SETTINGS_SMS_GATEWAY_IP"))
        Assert.Null(NETRC.AppConfig.REF_READ_APPCONFIG("NO_SUCH_KEY"))
        Assert.StartsWith("Data Source=127.0.0.1,1433;", NETRC.AppConfig._SQL_CONNECTION_STRING)
    End Sub

    <Fact>
    Public Sub Crypto_DecryptsOpensslValue_AndFailsOnWrongKey()
        ' As talvedex.vb reads its server address.
        Assert.Equal("http://127.0.0.1:8099", NETRC.RecordCrypto.REF_AES_DECRYPT(NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_ADDRESS"), "#default_key", True))
        Assert.ThrowsAny(Of CryptographicException)(Function() NETRC.RecordCrypto.REF_AES_DECRYPT(SERVER_URL_ENCRYPTED, "#wrong_key"))
        Assert.Equal("", NETRC.RecordCrypto.REF_AES_DECRYPT(SERVER_URL_ENCRYPTED, "#wrong_key", False))
        Assert.Throws(Of FormatException)(Function() NETRC.RecordCrypto.REF_AES_DECRYPT("not base64!", "#default_key"))
    End Sub

    <Fact>
    Public Sub HttpParams_BuildsFormBody()
        Dim q = ""
        q = NETRC.HttpParams.REF_ADD_PARAMETER(q, "PARAM_PLAIN", "a b&c", False)
        q = NETRC.HttpParams.REF_ADD_PARAMETER(q, "PARAM_TEXT", "a b&c=d%/é", True)
        q = NETRC.HttpParams.REF_ADD_PARAMETER(q, "PARAM_ID", -9223372036854700000L, True)
        q = NETRC.HttpParams.REF_ADD_PARAMETER(q, "PARAM_PRICE", 12.5)
        For Each row In {New Object() {1, DBNull.Value}, New Object() {2, New Date(2024, 3, 9, 14, 5, 0)}}
            q = NETRC.HttpParams.REF_ADD_PARAMETER(q, "PARAM_ROW_ID[]", row(0))
            q = NETRC.HttpParams.REF_ADD_PARAMETER(q, "PARAM_ROW_DATE[]", row(1))
        Next
        Assert.Equal("PARAM_PLAIN=a b&c&PARAM_TEXT=a%20b%26c%3Dd%25%2F%C3%A9&PARAM_ID=-9223372036854700000&PARAM_PRICE=12.5" &
                     "&PARAM_ROW_ID[]=1&PARAM_ROW_DATE[]=&PARAM_ROW_ID[]=2&PARAM_ROW_DATE[]=2024-03-09%2014%3A05%3A00", q)
    End Sub

    <Fact>
    Public Sub Http_SendsWithAndWithoutNonce_AndMapsTheResponse()
        Dim url As String = Nothing
        Dim server = StartServer(url)
        Try
            Dim body = NETRC.HttpParams.REF_ADD_PARAMETER("", "PARAM_ACCOUNT_USERNAME", "user 1", True)
            Dim r = Send(url & "/Record/user/get", "", body)
            Assert.Null(r.Item2)
            Assert.Contains("""DATA"":[{""ID"":1},{""ID"":2}]", r.Item1)
            Assert.Equal("TRUE", r.Item3.VAR_READ("IS_SUCCESS"))
            Assert.Equal(body, r.Item3.VAR_READ("ECHO"))
            Assert.Equal(2, r.Item3.VAR_TOTAL_RECORD)
            Assert.NotEqual(Thread.CurrentThread.ManagedThreadId, r.Item4)

            r = Send(url & "/Record/user/get", url & "/nonce", body)
            Assert.Equal(body & "&PARAM_NONCE=N-42", r.Item3.VAR_READ("ECHO"))

            ' A body that is not JSON still reaches the callback, with no map.
            r = Send(url & "/plain", "", body)
            Assert.Equal("not json", r.Item1)
            Assert.Null(r.Item3)
        Finally
            server.Close()
        End Try
        ' Nothing listens there any more: the transport error reaches the callback.
        Dim failed = Send(url & "/Record/user/get", "", "")
        Assert.Equal("", failed.Item1)
        Assert.IsAssignableFrom(Of WebException)(failed.Item2)
        Assert.Null(failed.Item3)
    End Sub

    <Fact>
    Public Sub Http_CallsBackOnTheFormThread_WhileAppConfigSleeps()
        Dim url As String = Nothing
        Dim server = StartServer(url)
        Using f As New Form
            Dim handle = f.Handle
            Dim callbackThread = -1
            NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(url & "/x", "", "A=1", Sub(r, e, m) callbackThread = Thread.CurrentThread.ManagedThreadId, f, 5000)
            Dim waited = 0
            While callbackThread = -1 AndAlso waited < 15000
                NETRC.AppConfig.REF_SLEEP(32L) : waited += 32
            End While
            server.Close()
            Assert.Equal(Thread.CurrentThread.ManagedThreadId, callbackThread)
        End Using
    End Sub

    <Fact>
    Public Sub Json_ExtractsTypedColumnsOfEveryRecord()
        Dim pages = {"{""ERROR_MESSAGE"":"""",""IS_SUCCESS"":""TRUE"",""TOTAL_RECORD"":3,""DATA"":[" &
                         "{""ID"":""7"",""BIG"":9007199254740993,""PRICE"":""12.50"",""NAME"":""Tea"",""FLAG"":1,""AT"":""2024-03-09 14:05:00""}," &
                         "{""ID"":8,""BIG"":null,""PRICE"":3,""NAME"":""2024-01-01T00:00:00"",""FLAG"":true}]}",
                     "{""ERROR_MESSAGE"":"""",""IS_SUCCESS"":""TRUE"",""TOTAL_RECORD"":3,""DATA"":[{""ID"":9,""PRICE"":"""",""AT"":""2024-12-31""}]}"}
        Assert.Equal({7, 8, 9}, NETRC._JSON.REF_EXTRACT_INT_DATASET(pages, "ID"))
        Assert.Equal({9007199254740993L, 0L, 0L}, NETRC._JSON.REF_EXTRACT_LONG_DATASET(pages, "BIG"))
        Assert.Equal({12.5, 3.0, 0.0}, NETRC._JSON.REF_EXTRACT_DOUBLE_DATASET(pages, "PRICE"))
        Assert.Equal({"Tea", "2024-01-01T00:00:00", ""}, NETRC._JSON.REF_EXTRACT_STRING_DATASET(pages, "NAME"))
        Assert.Equal(New Byte() {1, 1, 0}, NETRC._JSON.REF_EXTRACT_BYTE_DATASET(pages, "FLAG"))
        Assert.Equal({New Date(2024, 3, 9, 14, 5, 0), Date.MinValue, New Date(2024, 12, 31)}, NETRC._JSON.REF_EXTRACT_DATETIME_DATASET(pages, "AT"))
        Assert.ThrowsAny(Of Newtonsoft.Json.JsonException)(Function() NETRC._JSON.REF_EXTRACT_INT_DATASET({"[**::not json"}, "ID"))
    End Sub

End Class
