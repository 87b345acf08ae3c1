Imports Newtonsoft.Json.Linq
Imports talvedex.BRIBELIO

' The five upload jobs of 002 (NETCUS.HttpSync._SYNC.<kind>.CUS_SYNCHRONIZER) as a caller starts them:
' pending rows in the local database talvedex (through stubs/SqlServer), stubs/SyncServer as the server.
' The upload tables belong to these jobs, so each test empties them first (SQL text through the stand-in).
Public Class UploadTests
    Inherits ServerJobTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with the server URL set, the
    ''' five upload tables empty and the server state reset.
    ''' </summary>
    Public Sub New()
        NETSET.SERVER_URL = SERVER
        SQL("DELETE FROM REC_CASHBD; DELETE FROM REC_PRODUCT; DELETE FROM REC_RETURN; DELETE FROM REC_SALES; DELETE FROM REC_SHIFT")
        Post("/Test/reset")
    End Sub

    Private Shared Function Pending(TABLE As String) As Long
        ' IS_SYNCHRONIZED = 0 marks a row as still pending upload; the count is read from the
        ' first cell.
        Return CLng(SQL("SELECT COUNT(*) FROM " & TABLE & " WHERE IS_SYNCHRONIZED = 0").Rows(0)(0))
    End Function

    ' The rows the server stored for one upload kind, one object of NAME (without []) = value per row.
    Private Shared Function Uploads(KIND As String) As JArray
        ' If the server has stored nothing for KIND, the lookup gives Nothing, TryCast keeps it
        ' Nothing, and an empty JArray is returned instead.
        Return If(TryCast(JObject.Parse(Post("/Test/state"))("UPLOADS")(KIND), JArray), New JArray)
    End Function

    ' Starts an upload as a caller does (no form, first attempt); its progress texts and callbacks go to LINES.
    Private Sub Start(JOB As Action(Of Action(Of Exception), Action(Of String, String, Date), Form, Integer))
        ' The completion callback notes "CALLBACK Nothing" on success and the exception message
        ' otherwise; the progress callback keeps only the text and drops the label and time.
        JOB(Sub(ex) Note("CALLBACK " & If(ex Is Nothing, "Nothing", ex.Message)), Sub(label, text, at) Note(text), Nothing, 0)
    End Sub

    ' Runs the upload, checks that its rows are marked, runs it again and checks that nothing more arrives.
    Private Function UploadTwice(JOB As Action(Of Action(Of Exception), Action(Of String, String, Date), Form, Integer), KIND As String, TABLE As String) As JArray
        ' The first run must mark every row, so no row is left pending.
        Start(JOB) : WaitFor("CALLBACK Nothing")
        Dim rows = Uploads(KIND)
        Assert.Equal(0L, Pending(TABLE))
        ' The second run waits on the count 2, meaning the second success callback.
        Start(JOB) : WaitFor("CALLBACK Nothing", 2)
        ' Because the rows were marked, the second run adds no uploads on the server.
        Assert.Equal(rows.Count, Uploads(KIND).Count)
        Return rows
    End Function

    <Fact>
    Public Sub CashBreakdowns_AreSentAndMarked()
        ' Two cash breakdown rows are inserted, with different original ids so they can be told
        ' apart in the upload order.
        SQL("INSERT INTO REC_CASHBD (REC_CASHBD_ID, REC_CASHBD_ORIGINAL_ID, REC_CASHBD_1K, REC_CASHBD_CENT, LAST_MODIFIED_DATE) VALUES (101, 7, 3, 45, '2024-05-01 10:00:00'), (102, 8, 1, 0, '2024-05-01 11:00:00')")
        Dim rows = UploadTwice(AddressOf NETCUS.HttpSync._SYNC._CASH_BREAK_DOWN.CUS_SYNCHRONIZER, "cashbreakdown", "REC_CASHBD")
        Assert.Equal(2, rows.Count)
        ' Each short field name gets the PARAM_REC_CASHBD_ prefix, and the values are compared as
        ' strings in order; STATUS is sent as "2".
        Assert.Equal({"-9223372036854700000", "7", "3", "45", "2"}, {"ID", "ORIGINAL_ID", "1K", "CENT", "STATUS"}.Select(Function(f) CStr(rows(0)("PARAM_REC_CASHBD_" & f))))
        Assert.Equal("8", CStr(rows(1)("PARAM_REC_CASHBD_ORIGINAL_ID")))
    End Sub

    <Fact>
    Public Sub Products_AreSentAndMarked()
        SQL("INSERT INTO REC_PRODUCT (CAT_PRODUCT_ID, REC_PRODUCT_SALES_DATE, CAT_PRODUCT_NAME, REC_PRODUCT_INVENTORY, REC_PRODUCT_SALES, REC_PRODUCT_CREDIT, REC_PRODUCT_SUPPLIER) VALUES (501, '2024-05-02 00:00:00', 'Pen', 40, 12.5, 1, 'ACME')")
        Dim rows = UploadTwice(AddressOf NETCUS.HttpSync._SYNC._PRODUCT.CUS_SYNCHRONIZER, "product", "REC_PRODUCT")
        Assert.Single(rows)
        ' Decimals are sent with two places: 40 becomes "40.00", 12.5 becomes "12.50" and the
        ' credit 1 becomes "1.00"; RETURN was not inserted and goes as "0".
        Assert.Equal({"-1", "Pen", "2024-05-02 00:00:00", "40.00", "12.50", "0", "1.00", "ACME", "2"},
                     {"ID", "DESCRIPTION", "DATE", "INVENTORY", "SALES", "RETURN", "CREDIT", "SUPPLIER", "STATUS"}.Select(Function(f) CStr(rows(0)("PARAM_REC_PRODUCT_" & f))))
    End Sub

    <Fact>
    Public Sub Returns_AreSentAndMarked()
        SQL("INSERT INTO REC_RETURN (REC_TRANS_COUNT, REC_TRANS_TOTAL, REC_TRANS_DATE, REC_WORKSTATION_NAME, REC_TRANS_LAST_UPDATE) VALUES (2, 99.75, '2024-05-03 09:30:00', 'POS-1', '2024-05-03 09:31:00')")
        Dim rows = UploadTwice(AddressOf NETCUS.HttpSync._SYNC._RETURN.CUS_SYNCHRONIZER, "return", "REC_RETURN")
        Assert.Single(rows)
        ' ZERO_RATED was not inserted and is sent as "0".
        Assert.Equal({"-1", "2", "99.75", "0", "2024-05-03 09:30:00", "POS-1", "2"},
                     {"ID", "COUNT", "TOTAL", "ZERO_RATED", "DATE", "WORKSTATION_NAME", "STATUS"}.Select(Function(f) CStr(rows(0)("PARAM_REC_RETURN_" & f))))
    End Sub

    <Fact>
    Public Sub Sales_AreSentAndMarked()
        SQL("INSERT INTO REC_SALES (REC_TRANS_COUNT, REC_TRANS_TOTAL, REC_SALE_VATABLE, REC_PAYMENT_CARD, REC_TRANS_DATE, REC_TRANS_LAST_UPDATE) VALUES (5, 250, 223.21, 100, '2024-05-04 08:00:00', '2024-05-04 08:05:00'), (1, 10, 0, 0, '2024-05-04 09:00:00', '2024-05-04 09:00:00')")
        Dim rows = UploadTwice(AddressOf NETCUS.HttpSync._SYNC._SALES.CUS_SYNCHRONIZER, "sales", "REC_SALES")
        Assert.Equal(2, rows.Count)
        ' REC_PAYMENT_CARD is sent as PAY_CREDIT, and 250 becomes "250.00".
        Assert.Equal({"-1", "5", "250.00", "223.21", "100.00", "2024-05-04 08:00:00", "2"},
                     {"ID", "COUNT", "TOTAL", "VATABLE", "PAY_CREDIT", "DATE", "STATUS"}.Select(Function(f) CStr(rows(0)("PARAM_REC_SALE_" & f))))
        ' The second row's total of 10 becomes "10.00".
        Assert.Equal("10.00", CStr(rows(1)("PARAM_REC_SALE_TOTAL")))
    End Sub

    <Fact>
    Public Sub Shifts_AreSentAndMarked_CashBreakdownsLeftPending()
        SQL("INSERT INTO REC_SHIFT (REC_SHIFT_COUNT, REC_SHIFT_CASHIER, REC_SHIFT_TOTAL, REC_SHIFT_BEGIN, LAST_MODIFIED_DATE) VALUES (12, 'Ana', 1500.5, '2024-05-05 08:00:00', '2024-05-05 17:00:00'); " &
            "INSERT INTO REC_CASHBD (REC_CASHBD_ID, LAST_MODIFIED_DATE) VALUES (201, '2024-05-05 16:00:00')")
        Dim rows = UploadTwice(AddressOf NETCUS.HttpSync._SYNC._SHIFT.CUS_SYNCHRONIZER, "shift", "REC_SHIFT")
        Assert.Single(rows)
        Assert.Equal({"-9223372036854700000", "12", "Ana", "1500.50", "2024-05-05 08:00:00", "2"},
                     {"ID", "COUNT", "CASHIER", "TOTAL", "BEGIN", "STATUS"}.Select(Function(f) CStr(rows(0)("PARAM_REC_SHIFT_" & f))))
        Assert.Equal(1L, Pending("REC_CASHBD"))
    End Sub

    <Fact>
    Public Sub ReplyWithoutSuccess_LeavesRowsPending_ThenRetries()
        ' An address the server does not serve answers with text, not JSON.
        NETSET.SERVER_URL = SERVER & "/Unknown"
        ' Only the count and total are set on this sale.
        SQL("INSERT INTO REC_SALES (REC_TRANS_COUNT, REC_TRANS_TOTAL) VALUES (3, 30)")
        Start(AddressOf NETCUS.HttpSync._SYNC._SALES.CUS_SYNCHRONIZER)
        ' The error text shows the request path as the server URL followed by
        ' /Category/sales/sync.
        WaitFor("Unknown address /Unknown/Category/sales/sync")
        WaitFor("System will retry in 10 seconds")
        ' A failed reply leaves the row pending, and the server stores nothing.
        Assert.Equal(1L, Pending("REC_SALES"))
        Assert.Empty(Uploads("sales"))
        ' The retry after 10 s goes to the server's own address.
        NETSET.SERVER_URL = SERVER
        ' The longer wait leaves room for the 10-second retry delay.
        WaitFor("CALLBACK Nothing", 1, 40)
        Assert.Equal(0L, Pending("REC_SALES"))
        Assert.Equal("3", CStr(Uploads("sales").Single()("PARAM_REC_SALE_COUNT")))
    End Sub

    <Fact>
    Public Sub RowsWithIdOrCountNotAboveZero_AreNotSent()
        ' Cash breakdown ids 0 and -5, product id 0 and shift count 0 are not above zero, so only
        ' 301, 601 and the shift with count 4 should reach the server.
        SQL("INSERT INTO REC_CASHBD (REC_CASHBD_ID, REC_CASHBD_ORIGINAL_ID) VALUES (0, 1), (-5, 2), (301, 3); " &
            "INSERT INTO REC_PRODUCT (CAT_PRODUCT_ID, REC_PRODUCT_SALES_DATE, CAT_PRODUCT_NAME) VALUES (0, '2024-05-06', 'none'), (601, '2024-05-06', 'Ink'); " &
            "INSERT INTO REC_SHIFT (REC_SHIFT_COUNT, REC_SHIFT_CASHIER) VALUES (0, 'idle'), (4, 'Ben')")
        Start(AddressOf NETCUS.HttpSync._SYNC._CASH_BREAK_DOWN.CUS_SYNCHRONIZER)
        Start(AddressOf NETCUS.HttpSync._SYNC._PRODUCT.CUS_SYNCHRONIZER)
        Start(AddressOf NETCUS.HttpSync._SYNC._SHIFT.CUS_SYNCHRONIZER)
        WaitFor("CALLBACK Nothing", 3)
        Assert.Equal("3", CStr(Uploads("cashbreakdown").Single()("PARAM_REC_CASHBD_ORIGINAL_ID")))
        Assert.Equal("Ink", CStr(Uploads("product").Single()("PARAM_REC_PRODUCT_DESCRIPTION")))
        Assert.Equal("Ben", CStr(Uploads("shift").Single()("PARAM_REC_SHIFT_CASHIER")))
    End Sub

End Class
