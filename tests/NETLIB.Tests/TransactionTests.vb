Imports System.IO
Imports Newtonsoft.Json.Linq

' talvedex.exe run as its users run it (under mono, with its own .exe.config) on one pending linker row.
Public Class TransactionTests
    Inherits ServerJobTests

    ''' <summary>
    ''' Five levels up from the test output folder, the path reaches the program's net48 Debug
    ''' build, which must already exist.
    ''' </summary>
    Private Shared ReadOnly EXE_DIR As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "002_talvedexBRIBELIO", "src", "bin", "Debug", "net48"))

    Private Shared Function RunExe(exeDir As String) As Process
        ' The path is quoted so that spaces survive, and UseShellExecute must be False for
        ' EnvironmentVariables to be applied.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(exeDir, "talvedexBRIBELIO.exe") & """") With {.UseShellExecute = False, .WorkingDirectory = exeDir}
        ' MONO_IOMAP=all makes mono resolve paths with Windows separators and file names in any
        ' letter case.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ' Queues one request, runs the program, and gives the row it wrote back.
    Private Shared Function RunOnPendingRow(pricePaid As Decimal, Optional exeDir As String = Nothing) As DataRow
        ' The server is reset and REC_LINKER is emptied, so the single row inserted next, with
        ' this machine's name and status 1, is the only pending request.
        Post("/Test/reset")
        SQL("DELETE FROM REC_LINKER")
        SQL("INSERT INTO REC_LINKER (REC_LINKER_MACHINE, REC_LINKER_STATUS, REC_LINKER_JSON_REQ, REC_LINKER_PRICE_PAID) VALUES (@p0, 1, @p1, @p2)", Environment.MachineName, "{""BILL"":""ACCT-7""}", pricePaid)
        Using p = RunExe(If(exeDir, EXE_DIR))
            ' The run is capped at two minutes, and a hung process is killed before the assertion
            ' fails, so it is not left running.
            Dim ENDED = p.WaitForExit(120000)
            If Not ENDED Then p.Kill()
            Assert.True(ENDED, "the program did not end")
        End Using
        ' Rows(0) is that single inserted row.
        Return SQL("SELECT * FROM REC_LINKER").Rows(0)
    End Function

    <Fact>
    Public Sub PostsThePendingRequestAndWritesTheServersCodes()
        Dim row = RunOnPendingRow(120D)
        Assert.Equal(2, CInt(row("REC_LINKER_STATUS")))
        Assert.Equal("TX000001", row("REC_LINKER_CODE_INTERNAL").ToString())
        Assert.Equal(120D, CDec(row("REC_LINKER_PRICE_DEBIT")))
        Assert.Equal(880D, CDec(row("REC_LINKER_WALLET_BALANCE")))
        Assert.Equal("", row("REC_LINKER_SYNC_RES").ToString())
        Assert.StartsWith("{", row("REC_LINKER_JSON_RES").ToString())
        Dim state = JObject.Parse(Post("/Test/state"))
        Assert.Equal(880D, CDec(state("WALLET")))
        Assert.Equal("{""BILL"":""ACCT-7""}", CStr(state("TRANSACTIONS")(0)("JSON_REQ")))
    End Sub

    <Fact>
    Public Sub RefusedRequestIsWrittenWithTheServersErrorText()
        ' 5000 is more than the 1000 wallet, so the server refuses the request, nothing is debited
        ' and the wallet stays at 1000.
        Dim row = RunOnPendingRow(5000D)
        Assert.Equal(2, CInt(row("REC_LINKER_STATUS")))
        Assert.Equal("Insufficient wallet balance", row("REC_LINKER_SYNC_RES").ToString())
        Assert.Contains("""IS_SUCCESS"":""FALSE""", row("REC_LINKER_JSON_RES").ToString())
        Assert.Equal(0D, CDec(row("REC_LINKER_PRICE_DEBIT")))
        Assert.Contains("""WALLET"":1000", Post("/Test/state"))
    End Sub

    <Fact>
    Public Sub ReplyThatIsNotJsonIsWrittenAsTheResult()
        ' CLIENT_ADDRESS http://127.0.0.1:8099/Unknown, an address the server does not serve.
        Dim row = RunOnPendingRow(10D, CopyWithAddress("F2V31XMLjbZVfcdduLNymJDvdjZR5CLo1Wgv1BtCp62s6i9cnpmE+BFWt4t5mHPS"))
        Assert.Equal("Unknown address /Unknown/Record/transaction/save", row("REC_LINKER_SYNC_RES").ToString())
        ' A reply that is not JSON is stored unchanged in both the sync result and the JSON result
        ' columns.
        Assert.Equal(row("REC_LINKER_SYNC_RES"), row("REC_LINKER_JSON_RES"))
    End Sub

    ' A copy of the program whose CLIENT_ADDRESS is the given encrypted value.
    Private Shared Function CopyWithAddress(encrypted As String) As String
        ' The copy goes into a unique temp folder so that editing its config leaves the shared
        ' build untouched; only top-level files are copied.
        Dim copy = Path.Combine(Path.GetTempPath(), "talvedex_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(copy)
        For Each f In Directory.GetFiles(EXE_DIR)
            File.Copy(f, Path.Combine(copy, Path.GetFileName(f)))
        Next
        Dim config = Path.Combine(copy, "talvedexBRIBELIO.exe.config")
        Dim doc = Xml.Linq.XDocument.Load(config)
        ' The XML axis finds every add element at any depth, and First throws if no CLIENT_ADDRESS
        ' key exists.
        doc...<add>.First(Function(a) a.@key = "CLIENT_ADDRESS").@value = encrypted
        doc.Save(config)
        Return copy
    End Function

    <Fact>
    Public Sub NoPendingRequestShowsAMessageAndEnds()
        Post("/Test/reset")
        SQL("DELETE FROM REC_LINKER")
        ' REC_LINKER is left empty, so the program has nothing to send.
        Using p = RunExe(EXE_DIR)
            Try
                ' The message box is the program's only window; xdotool answers it with Return.
                Dim window = ""
                ' The loop polls up to 60 times at 500 ms each, giving the window about 30 seconds
                ' to appear; the first line of output is the first matching window id.
                For i = 1 To 60
                    window = Xdotool("search --name talvedexBRIBELIO").Split(CChar(vbLf))(0)
                    If window <> "" Then Exit For
                    Threading.Thread.Sleep(500)
                Next
                Assert.NotEqual("", window)
                ' The process still running confirms that it is waiting on the message box.
                Assert.False(p.HasExited)
                Xdotool("key --window " & window & " Return")
                Assert.True(p.WaitForExit(30000), "the program did not end")
            Finally
                ' The process is killed in Finally, so a failed assertion does not leave it
                ' running.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
        ' An empty transaction list shows that nothing was posted.
        Assert.Contains("""TRANSACTIONS"":[]", Post("/Test/state"))
    End Sub

    Private Shared Function Xdotool(args As String) As String
        ' Standard output is read to the end before WaitForExit, so a full pipe cannot block the
        ' child process.
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text.Trim()
        End Using
    End Function

    <Fact>
    Public Sub TransportErrorIsWrittenWithItsMessage()
        ' CLIENT_ADDRESS http://127.0.0.1:9, where nothing listens.
        Dim row = RunOnPendingRow(10D, CopyWithAddress("L5J/qbQGkJR5CbVjkZSfc0XgHuPwZ1a83pnqZpuiC76BFNtapLxYn5838v5ON6DX"))
        ' A transport failure still moves the row to status 2, leaves the JSON result empty and
        ' puts a non-empty message in the sync result.
        Assert.Equal(2, CInt(row("REC_LINKER_STATUS")))
        Assert.Equal("", row("REC_LINKER_JSON_RES").ToString())
        Assert.False(String.IsNullOrEmpty(row("REC_LINKER_SYNC_RES").ToString()))
    End Sub
End Class
