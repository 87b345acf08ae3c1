Imports System.Globalization
Imports System.Net
Imports System.Threading
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports talvedex.BRIBELIO

' What the import, upload and transaction tests share: stubs/SyncServer's address, SQL on the local database
' talvedex as the program reaches it (connectionStrings SQL_CONNECTION, through stubs/SqlServer), and a log of
' a job's progress texts and callbacks.
Public MustInherit Class ServerJobTests

    ''' <summary>
    ''' Base of every Post path. ImportTests also sets NETSET.SERVER_URL to it, so the jobs under
    ''' test reach the same stub as the test's own requests.
    ''' </summary>
    Protected Const SERVER As String = "http://127.0.0.1:8099"
    ''' <summary>
    ''' Job callbacks add to this list while the test thread polls it. Note and the wait helpers
    ''' therefore take SyncLock LINES around their reads and writes.
    ''' </summary>
    Protected ReadOnly LINES As New List(Of String)

    ''' <summary>
    ''' Sends BODY as a form-encoded POST to SERVER &amp; PATH and returns the reply text. WebClient
    ''' throws on a transport failure or an error status, so a failed call fails the test at that
    ''' point.
    ''' </summary>
    Protected Shared Function Post(PATH As String, Optional BODY As String = "") As String
        Using client As New WebClient
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            Return client.UploadString(SERVER & PATH, BODY)
        End Using
    End Function

    ' One batch; VALUES are its parameters @p0, @p1, ….
    Protected Shared Function SQL(QUERY As String, ParamArray VALUES() As Object) As DataTable
        ' The result is the table that Load fills. For batches that return no rows, such as DELETE
        ' or ALTER, the callers ignore it.
        SQL = New DataTable
        Using conn As New SqlConnection(NETRC.AppConfig._SQL_CONNECTION_STRING), cmd As New SqlCommand(QUERY, conn)
            ' AddWithValue infers each SQL type from the value's .NET type. No caller here passes
            ' values, so table and column names are concatenated into QUERY instead.
            For i = 0 To VALUES.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, VALUES(i))
            Next
            ' Opened only once the parameters are in place. The Using block closes the connection
            ' after Load has read the whole reader.
            conn.Open()
            SQL.Load(cmd.ExecuteReader())
        End Using
    End Function

    ''' <summary>
    ''' Takes the same lock as the wait helpers, so a callback adding a line cannot collide with a
    ''' poll that enumerates the list.
    ''' </summary>
    Protected Sub Note(TEXT As String)
        SyncLock LINES
            LINES.Add(TEXT)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Evaluates DONE, then fails the test if the deadline has passed, then sleeps 50 ms and
    ''' repeats. On a timeout the message holds every noted line joined by " | ", showing how far
    ''' the job got.
    ''' </summary>
    Protected Sub WaitUntil(DONE As Func(Of Boolean), Optional SECONDS As Integer = 60)
        ' The deadline comes from the local clock at entry. With the default of 60, the first poll
        ' after a minute fails.
        Dim UNTIL = Now.AddSeconds(SECONDS)
        Do Until DONE()
            SyncLock LINES
                ' Locked because String.Join enumerates LINES while a callback may be adding to
                ' it.
                Assert.True(Now < UNTIL, "waited: " & String.Join(" | ", LINES))
            End SyncLock
            Thread.Sleep(50)
        Loop
    End Sub

    ' Until TEXT was noted TIMES times.
    Protected Sub WaitFor(TEXT As String, Optional TIMES As Integer = 1, Optional SECONDS As Integer = 30)
        ' Counts exact whole-line matches only. A line that merely contains TEXT does not count.
        WaitUntil(Function()
                      SyncLock LINES
                          Return LINES.Where(Function(l) l = TEXT).Count >= TIMES
                      End SyncLock
                  End Function, SECONDS)
    End Sub

End Class

' The eleven import jobs of 002 (NETCUS.HttpSync.Import.<kind>.CUS_IMPORT) driven as a caller drives them: the
' Nothing callback says a reply came, "CALL-IT-AGAIN!" that its page was saved, so the next page is asked for.
' stubs/SyncServer is the server, the local database talvedex (through stubs/SqlServer) holds the IMP_* tables.
Public Class ImportTests
    Inherits ServerJobTests

    ''' <summary>
    ''' xUnit builds a new instance for each test. So every test starts with the jobs pointed at the
    ''' stub and the stub's data reset.
    ''' </summary>
    Public Sub New()
        NETSET.SERVER_URL = SERVER
        Post("/Test/reset")
    End Sub

    ' Every record the server holds at URL, in ID order.
    Private Shared Function ServerRows(URL As String, ID As String) As JArray
        ' Asks for every record in one page (skip 0, a limit of 100000), sorted ascending by ID.
        ' This matches the ORDER BY that ImportKind uses on the local table, so SameRows can pair
        ' rows by position.
        Return CType(JObject.Parse(Post(URL, "PARAM_ACCOUNT_USERNAME=talvedex_client&PARAM_ACCOUNT_PASSWORD=sandbox-2024&PARAM_ORDER_FIELD=" & ID & "&PARAM_ORDER_TYPE=ASC&PARAM_SKIP=0&PARAM_LIMIT=100000"))("DATA"), JArray)
    End Function

    ''' <summary>
    ''' Brings a JSON value and a database value to one text so they can be compared. Dates become
    ''' the sortable "s" form, anything that parses as a number becomes a decimal with at most five
    ''' places and no trailing zeros, and other text stays as it is.
    ''' </summary>
    Private Shared Function Norm(VALUE As Object) As String
        Dim NUMBER As Decimal, STAMP As Date
        Dim TEXT = Convert.ToString(VALUE, CultureInfo.InvariantCulture)
        ' Checked before the number parse, so a Date read from the database never goes through its
        ' invariant text form.
        If TypeOf VALUE Is Date Then Return CDate(VALUE).ToString("s")
        ' Example: JSON 1520.75 and a decimal column read as 1520.7500 both give "1520.75". An
        ' integer ID such as 9101 gives "9101", and 1.123456 would round to "1.12346".
        If Decimal.TryParse(TEXT, NumberStyles.Float, CultureInfo.InvariantCulture, NUMBER) Then Return NUMBER.ToString("0.#####", CultureInfo.InvariantCulture)
        ' A date sent as text ends in the same "s" form as the Date read back from its column, so
        ' the two compare equal.
        If Date.TryParse(TEXT, CultureInfo.InvariantCulture, DateTimeStyles.None, STAMP) Then Return STAMP.ToString("s")
        Return TEXT
    End Function

    ' The table holds exactly the given records: every column a record has, with the record's value.
    Private Shared Sub SameRows(RECORDS As JArray, TABLE As DataTable)
        ' Row counts are compared first, so an extra or a missing row fails before any value is
        ' checked. Rows are then paired by index, so both sides must be in the same ID order.
        Assert.Equal(RECORDS.Count, TABLE.Rows.Count)
        For i = 0 To RECORDS.Count - 1
            For Each COL As DataColumn In TABLE.Columns
                ' Only the columns a record carries are checked. Fields the server leaves out,
                ' like those missing from the second vendor, are skipped. The column name is part
                ' of both sides, so a failure names the column that differs.
                If RECORDS(i)(COL.ColumnName) IsNot Nothing Then Assert.Equal(COL.ColumnName & "=" & Norm(CType(RECORDS(i)(COL.ColumnName), JValue).Value), COL.ColumnName & "=" & Norm(TABLE.Rows(i)(COL)))
            Next
        Next
    End Sub

    ' Drives one import from page 0 as its caller does: the next page on "CALL-IT-AGAIN!", until the reply to
    ' LAST_PAGE (the first page with no records) has come.
    Private Sub Drive(JOB As Action(Of Action(Of Exception), Action(Of String, String, Date), Form, Long, Integer), LAST_PAGE As Long)
        ' HANDLER captures PAGE and DONE when the job reports back. WaitUntil below reads DONE.
        Dim PAGE As Long = 0, DONE As Boolean = False
        ' Declared before it is assigned so that the lambda can pass itself as the handler of the
        ' next page's call.
        Dim HANDLER As Action(Of Exception) = Nothing
        HANDLER = Sub(ex)
                      Note("CALLBACK " & If(ex Is Nothing, "Nothing", ex.Message))
                      If ex Is Nothing Then
                          ' Every page's reply first gives Nothing. So DONE turns True only once
                          ' PAGE has already advanced to LAST_PAGE.
                          DONE = (PAGE = LAST_PAGE)
                      ElseIf ex.Message = "CALL-IT-AGAIN!" Then
                          ' Any other exception is only noted. No next page is asked for and DONE
                          ' stays False, so the wait times out showing that message.
                          PAGE += 1
                          JOB(HANDLER, Sub(label, text, at) Note(text), Nothing, PAGE, 0)
                      End If
                  End Sub
        JOB(HANDLER, Sub(label, text, at) Note(text), Nothing, 0, 0)
        ' The wait covers all pages of the kind, with up to 120 seconds in total.
        WaitUntil(Function() DONE, 120)
    End Sub

    ' Imports one kind to its end and checks that its import table holds every server record.
    Private Sub ImportKind(JOB As Action(Of Action(Of Exception), Action(Of String, String, Date), Form, Long, Integer), URL As String, TABLE As String, ID As String)
        ' Read before the import, so that both the expected records and the page count come from
        ' the stub's current data.
        Dim RECORDS = ServerRows(URL, ID)
        ' An empty record set would let SameRows pass without comparing anything.
        Assert.NotEmpty(RECORDS)
        ' Clears the import table so that the rows found afterwards are only those this import
        ' wrote.
        SQL("DELETE FROM " & TABLE)
        ' Assumes 250 records a page and finds the first page with none. For 600 records, pages 0
        ' to 2 hold 250, 250 and 100, and (600 + 249) \ 250 = 3. For 500 records, 749 \ 250 = 2,
        ' since page 2 is already empty.
        Drive(JOB, (RECORDS.Count + 249) \ 250)
        SameRows(RECORDS, SQL("SELECT * FROM " & TABLE & " ORDER BY " & ID))
    End Sub

    <Fact>
    Public Sub Categories_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._BASE_CATEGORY.CUS_IMPORT, "/Category/prodcat/get", "IMP_CAT_PRODCAT", "CAT_PRODCAT_ID")
    End Sub

    <Fact>
    Public Sub PricingSchemes_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._BASE_PRICING_SCHEME.CUS_IMPORT, "/Category/pricescheme/get", "IMP_CAT_PRICESCME", "CAT_PRICESCME_ID")
    End Sub

    <Fact>
    Public Sub Products_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._BASE_PRODUCT.CUS_IMPORT, "/Category/product/get", "IMP_CAT_PRODUCT", "CAT_PRODUCT_ID")
    End Sub

    <Fact>
    Public Sub UnitsOfMeasure_AreImportedPastTheFirstPage()
        ImportKind(AddressOf NETCUS.HttpSync.Import._BASE_UoM.CUS_IMPORT, "/Category/uom/get", "IMP_CAT_UOM", "CAT_UOM_ID")
        Assert.Contains("CALLBACK CALL-IT-AGAIN!", LINES)
        ' Two or more means pages 0 and 1 were both saved before the empty page came. That holds
        ' only while the stub has more than 250 units of measure.
        Assert.True(LINES.Where(Function(l) l = "CALLBACK CALL-IT-AGAIN!").Count >= 2)
    End Sub

    <Fact>
    Public Sub NewStockLines_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._INV_NEW_STOCK_LINE.CUS_IMPORT, "/Record/newstockln/get", "IMP_REC_NEWSTOCKLN", "REC_NEWSTOCKLN_ID")
    End Sub

    <Fact>
    Public Sub ProductBundles_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._INV_PRODUCT_BUNDLE.CUS_IMPORT, "/Category/bundle/get", "IMP_CAT_PRODBUNDLE", "CAT_PRODBUNDLE_ID")
    End Sub

    <Fact>
    Public Sub ProductPrices_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._INV_PRODUCT_PRICING.CUS_IMPORT, "/Category/prodprice/get", "IMP_CAT_PRODPRICE", "CAT_PRODPRICE_ID")
    End Sub

    <Fact>
    Public Sub UomConversions_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._INV_UOM_CONVESION.CUS_IMPORT, "/Category/uomconvert/get", "IMP_CAT_UOMCONV", "CAT_UOMCONV_ID")
    End Sub

    <Fact>
    Public Sub Users_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._BASE_USER.CUS_IMPORT, "/Record/user/get", "IMP_REC_USER", "REC_USER_ID")
    End Sub

    <Fact>
    Public Sub UserRights_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._BASE_USER_RIGHTS.CUS_IMPORT, "/Record/userrights/get", "IMP_REC_URIGHTS", "REC_URIGHTS_ID")
    End Sub

    <Fact>
    Public Sub UserRoles_AreImported()
        ImportKind(AddressOf NETCUS.HttpSync.Import._BASE_USER_ROLE.CUS_IMPORT, "/Record/userrole/get", "IMP_REC_UROLE", "REC_UROLE_ID")
    End Sub

    ' A response text as the server sends it, holding RECORDS.
    Private Shared Function Reply(RECORDS As JArray) As String
        ' Wraps RECORDS with a success flag, an empty error text and TOTAL_RECORD equal to
        ' RECORDS.Count. This is the same shape ServerRows reads DATA from.
        Return New JObject(New JProperty("ERROR_MESSAGE", ""), New JProperty("IS_SUCCESS", "TRUE"), New JProperty("TOTAL_RECORD", RECORDS.Count), New JProperty("DATA", RECORDS)).ToString()
    End Function

    <Fact>
    Public Sub Vendors_AreSavedFromAResponseText()
        ' The second vendor carries only some of the fields, so SameRows checks just those in its
        ' row.
        Dim RECORDS = JArray.Parse("[{""CAT_VENDOR_ID"":9101,""CAT_VENDOR_CODE"":""V-9101"",""CAT_VENDOR_DESCRIPTION"":""Acme Trading"",""CAT_VENDOR_ADDRESS"":""1 Main St"",""CAT_VENDOR_WEBSITE"":""acme.test"",""CAT_VENDOR_MOBILE"":""0917"",""CAT_VENDOR_PHONE"":""555-0101"",""CAT_VENDOR_EMAIL"":""a@acme.test"",""CAT_VENDOR_IS_ACTIVE"":1,""CAT_VENDOR_TIN"":""123-456""}," &
                                   "{""CAT_VENDOR_ID"":9102,""CAT_VENDOR_CODE"":""V-9102"",""CAT_VENDOR_DESCRIPTION"":""Bolt Supply"",""CAT_VENDOR_IS_ACTIVE"":0}]")
        ' Removes only the two IDs this test writes and leaves other import rows in place.
        SQL("DELETE FROM IMP_CAT_VENDOR WHERE CAT_VENDOR_ID IN (9101, 9102)")
        ' CUS_SAVE takes an array of reply texts. Here it gets one and stores it directly, with no
        ' HTTP job involved.
        NETCUS.Sql.Import._BASE_VENDOR.CUS_SAVE({Reply(RECORDS)})
        SameRows(RECORDS, SQL("SELECT * FROM IMP_CAT_VENDOR WHERE CAT_VENDOR_ID IN (9101, 9102) ORDER BY CAT_VENDOR_ID"))
    End Sub

    <Fact>
    Public Sub NewStock_IsSavedFromAResponseText()
        ' Includes a date-time text and a decimal total, so both must come back from the table in
        ' a form Norm matches.
        Dim RECORDS = JArray.Parse("[{""REC_NEWSTOCK_ID"":9111,""REC_NEWSTOCK_CODE"":""NS-9111"",""REC_NEWSTOCK_DATE"":""2024-03-01T10:15:00"",""REC_NEWSTOCK_TOTAL"":1520.75,""REC_NEWSTOCK_STATUSID"":2,""REC_NEWSTOCK_REMARKS"":""first delivery"",""REC_NEWSTOCK_CAT_VENDOR_ID"":7,""REC_NEWSTOCK_TAG"":""A""}]")
        SQL("DELETE FROM IMP_REC_NEWSTOCK WHERE REC_NEWSTOCK_ID = 9111")
        NETCUS.Sql.Import._INV_NEWSTOCK.CUS_SAVE({Reply(RECORDS)})
        SameRows(RECORDS, SQL("SELECT * FROM IMP_REC_NEWSTOCK WHERE REC_NEWSTOCK_ID = 9111"))
    End Sub

    ''' <summary>
    ''' True when exactly one row of TABLE has 9201 in its ID column, the ID the replace test
    ''' plants.
    ''' </summary>
    Private Shared Function Has(TABLE As String, ID As String) As Boolean
        Return SQL("SELECT 1 FROM " & TABLE & " WHERE " & ID & " = 9201").Rows.Count = 1
    End Function

    <Fact>
    Public Sub Replace_MovesOneGroupEach_Truncate_EmptiesTheImportTables()
        ' Puts ID 9201 into the import tables of three groups and removes it from their live
        ' tables. Each CUS_REPLACE step then shows in exactly one live table.
        SQL("DELETE FROM CAT_UOM WHERE CAT_UOM_ID = 9201; DELETE FROM CAT_PRODBUNDLE WHERE CAT_PRODBUNDLE_ID = 9201; DELETE FROM REC_UROLE WHERE REC_UROLE_ID = 9201; " &
            "REPLACE INTO IMP_CAT_UOM VALUES (9201, 'Crate', 1); REPLACE INTO IMP_CAT_PRODBUNDLE VALUES (9201, 1, 2, 3); REPLACE INTO IMP_REC_UROLE VALUES (9201, 'Auditor')")
        NETCUS.Sql.Import._COMMON.CUS_REPLACE(1)
        ' Checks both that group 1 moved the unit of measure and that it left the bundle for group
        ' 2.
        Assert.True(Has("CAT_UOM", "CAT_UOM_ID") AndAlso Not Has("CAT_PRODBUNDLE", "CAT_PRODBUNDLE_ID"))
        NETCUS.Sql.Import._COMMON.CUS_REPLACE(2)
        ' Group 2 moves the bundle but not yet the user role.
        Assert.True(Has("CAT_PRODBUNDLE", "CAT_PRODBUNDLE_ID") AndAlso Not Has("REC_UROLE", "REC_UROLE_ID"))
        NETCUS.Sql.Import._COMMON.CUS_REPLACE(3)
        Assert.True(Has("REC_UROLE", "REC_UROLE_ID"))
        ' A replace that does not run is reported to the caller.
        Assert.ThrowsAny(Of Exception)(Sub() NETCUS.Sql.Import._COMMON.CUS_REPLACE(4))
        ' After truncation all three import tables must be empty. The live unit of measure copied
        ' by group 1 stays.
        NETCUS.Sql.Import._COMMON.CUS_TRUNCATE()
        ' UNION ALL gives one row for each row still left in any of the three tables, so any
        ' leftover fails Assert.Empty.
        Assert.Empty(SQL("SELECT 1 FROM IMP_CAT_UOM UNION ALL SELECT 1 FROM IMP_CAT_PRODBUNDLE UNION ALL SELECT 1 FROM IMP_REC_UROLE").Rows)
        Assert.True(Has("CAT_UOM", "CAT_UOM_ID"))
    End Sub

    <Fact>
    Public Sub TransportError_RetriesTheSamePage()
        ' Points the job at a port the test expects to refuse connections, so its first request
        ' fails.
        NETSET.SERVER_URL = "http://127.0.0.1:8098"
        ' The background task restores the stub address only after the job has noted the failure.
        ' The retry it then makes reaches the stub, and the import completes.
        Task.Run(Sub()
                     WaitUntil(Function() LINES.Contains("-- Request Failed --"))
                     NETSET.SERVER_URL = SERVER
                 End Sub)
        ' ImportKind's 120-second wait leaves room for the 10-second retry delay.
        ImportKind(AddressOf NETCUS.HttpSync.Import._INV_NEW_STOCK_LINE.CUS_IMPORT, "/Record/newstockln/get", "IMP_REC_NEWSTOCKLN", "REC_NEWSTOCKLN_ID")
        Assert.Contains("System will retry in 10 seconds", LINES)
    End Sub

    <Fact>
    Public Sub FailedSave_RollsBackThePage()
        ' The local table refuses the server's second UoM conversion, so the page's save fails after the first was written.
        SQL("DELETE FROM IMP_CAT_UOMCONV; ALTER TABLE IMP_CAT_UOMCONV ADD CONSTRAINT TEST_REFUSE_2 CHECK (CAT_UOMCONV_ID <> 2)")
        Try
            ' Called for page 0 only, with a handler that just notes. Nothing here asks for a next
            ' page.
            NETCUS.HttpSync.Import._INV_UOM_CONVESION.CUS_IMPORT(Sub(ex) Note("CALLBACK " & If(ex Is Nothing, "Nothing", ex.Message)), Sub(label, text, at) Note(text), Nothing, 0, 0)
            ' Waits for three lines: the progress text, the reply's Nothing, and then the save
            ' failure.
            WaitUntil(Function() LINES.Count >= 3)
            ' The order shows that the reply was acknowledged before the failing save was
            ' reported.
            Assert.Equal({"Downloading Records", "CALLBACK Nothing"}, LINES.Take(2))
            Assert.Contains("TEST_REFUSE_2", LINES(2))
            ' The first conversion, written before the refused one, must be gone too. So all of a
            ' page's writes stand or fall together.
            Assert.Empty(SQL("SELECT 1 FROM IMP_CAT_UOMCONV").Rows)
            ' Gives a late callback time to arrive before checking that a failed page never asks
            ' for the next one.
            Thread.Sleep(500)
            Assert.DoesNotContain("CALLBACK CALL-IT-AGAIN!", LINES)
        Finally
            ' Dropped in Finally, so that even a failed assertion leaves the table without the
            ' test constraint for later tests.
            SQL("ALTER TABLE IMP_CAT_UOMCONV DROP CONSTRAINT TEST_REFUSE_2")
        End Try
        ' With no handler, a failed save of the new stock lines is shown as progress.
        SQL("DELETE FROM IMP_REC_NEWSTOCKLN; ALTER TABLE IMP_REC_NEWSTOCKLN ADD CONSTRAINT TEST_REFUSE_ALL CHECK (REC_NEWSTOCKLN_ID < 0)")
        Try
            ' With a Nothing handler, the job has only the progress sink left to report the save
            ' failure on.
            NETCUS.HttpSync.Import._INV_NEW_STOCK_LINE.CUS_IMPORT(Nothing, Sub(label, text, at) Note(text), Nothing, 0, 0)
            WaitUntil(Function()
                          SyncLock LINES
                              ' Waits for a progress text that starts with the kind's label and
                              ' names the refusing constraint.
                              Return LINES.Any(Function(l) l.StartsWith("New Stock Line(SQL)") AndAlso l.Contains("TEST_REFUSE_ALL"))
                          End SyncLock
                      End Function)
        Finally
            SQL("ALTER TABLE IMP_REC_NEWSTOCKLN DROP CONSTRAINT TEST_REFUSE_ALL")
        End Try
    End Sub

End Class
