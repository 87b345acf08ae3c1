' Each nested class downloads one kind of record from the server, one page per call, and writes
' that page to the local SQL Server database. A call builds one request string of filter,
' ordering, paging and account parameters, sends it with CUS_SEND_REQUEST, and receives the reply
' in an Async Sub callback that turns it into records through CUS_PAGE_RECORDS. A page with
' records is saved through the matching Sql.Import class inside a transaction, after which the
' caller is sent a "CALL-IT-AGAIN!" exception. Failures while the request is being set up go to
' Import.CUS_FAILURE_AND_RETRY, and CUS_PAGE_RECORDS receives the same retry closure. That closure
' re-runs the same method with this call's page index and retry count. Each call keeps its state
' in locals that its closures capture, so concurrent calls do not share page or retry counters.
Imports NETLIB
Imports NETLIB.NETCLASS
Imports NETLIB.NETCLASS.NETSET
Imports NETLIB.NETCLASS.NETCC
Imports NETLIB.NETCLASS.NETCC._HTTP_BRIDGE
Imports NETLIB.NETCLASS.NETRC
Imports NETLIB.NETCLASS.NETRC.HttpParams
Imports NETLIB.NETCLASS.NETRC.RecordCrypto
Imports NETLIB.NETCLASS.NETRC.AppConfig
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.Toolkit._ARRAY
Imports NETLIB.NETCLASS.Toolkit.Logger

Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class Import
            Partial Public Class _INV_NEW_STOCK_LINE
                ''' <summary>
                ''' Imports one page of new stock lines. PAGE_INDEX and RETRY_COUNT are ByVal, so
                ''' changes made here reach only this call's closures and never the caller's
                ''' variables. CALLBACK_HANDLER may be Nothing, but PROGRESS_HANDLER is called
                ''' without a check and must be supplied.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(CALLBACK_HANDLER As Action(Of Exception), PROGRESS_HANDLER As Action(Of String, String, Date), PARENT_FORM As Form, PAGE_INDEX As Long, RETRY_COUNT As Integer)
                    ' Of the three imports, only this one passes a non-empty nonce URI to
                    ' CUS_SEND_REQUEST; CUS_SIGNATURE_IDS is declared empty.
                    Dim CUS_REQUEST_URI As String = SERVER_URL & "/Record/newstockln/get", CUS_SIGNATURE_IDS As Long() = {}, CUS_NONCE_URI As String = SERVER_URL & "/System/nonce/get"

                    ' RC_BATCH is both the PARAM_LIMIT page size and the PARAM_SKIP stride, so
                    ' pages stay contiguous only while one run uses the same value throughout.
                    ' RC_RECORDS is written by the reply callback and then read by the save loop.
                    Dim RC_TITLE As String = "New Stock Line", RC_RECORDS As String() = Nothing, CUS_RECORDS As String = "", RC_BUSY As Integer = 0, RC_BATCH As Integer = 250
                    ' The closure captures PAGE_INDEX and RETRY_COUNT as variables, not as copies.
                    ' A retry therefore sees any later change, for example the page advance after
                    ' a commit. The result of CUS_FAILURE_AND_RETRY is converted with CInt and
                    ' stored back into RETRY_COUNT. The inner CUS_IMPORT call reads RETRY_COUNT
                    ' when it runs, not when the closure is built.
                    Dim CUS_RETRY_PROCEDURE As Action = Sub() RETRY_COUNT = CInt(Import.CUS_FAILURE_AND_RETRY(RC_TITLE, RETRY_COUNT, PARENT_FORM, Sub() CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT), PROGRESS_HANDLER))
                    Try
                        ' REF_ADD_PARAMETER returns the extended string, so every line must assign
                        ' its result back to CUS_RECORDS or that parameter is dropped. All id and
                        ' foreign-key filters here receive the same Long literal.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_ID", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_REC_NEWSTOCK_ID", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_CAT_PRODUCT_ID", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_CAT_LOCATION_ID", -9223372036854700000, True)
                        ' Every numeric FROM/TO pair in this request receives the same Double
                        ' literal for both bounds, and so do the matching pairs further down.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_QUANTITY_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_QUANTITY_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_CAT_UOM_ID", -9223372036854700000, True)
                        ' The lot number and both expiry date bounds take fixed literal strings;
                        ' the two expiry bounds carry identical text.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_LOT_NUMBER", "#RAISE_FLAG:NULL;", True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_EXPIRY_DATE_FROM", "1000-01-01 01:00:00.0000000", True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_EXPIRY_DATE_TO", "1000-01-01 01:00:00.0000000", True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_COST_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_COST_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_SUBTOTAL_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_SUBTOTAL_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_ACT_QTY_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_ACT_QTY_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_OLD_QTY_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_OLD_QTY_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_PRICE_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_PRICE_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_REC_NEWSTOCKLN_STATUS", 0, True)
                        ' Ordering by the record id ascending gives every row a fixed place in the
                        ' sequence. Skip/limit paging then neither repeats nor misses rows while
                        ' the server data is unchanged.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ORDER_FIELD", "REC_NEWSTOCKLN_ID", True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ORDER_TYPE", "ASC", True)
                        ' Worked example: RC_BATCH = 250 and PAGE_INDEX = 3 give PARAM_SKIP = 750
                        ' and PARAM_LIMIT = 250, so rows 751 to 1000 in id order are asked for.
                        ' PAGE_INDEX = 0 starts at the first row. The product is already a Long
                        ' because PAGE_INDEX is Long.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_SKIP", CStr(CLng(RC_BATCH * PAGE_INDEX)), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_LIMIT", CStr(RC_BATCH), True)
                        ' The username and password are read from the application config and
                        ' passed through REF_AES_DECRYPT on every call, so a changed stored value
                        ' is used from the next page request on.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ACCOUNT_USERNAME", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ACCOUNT_PASSWORD", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        ' This message is raised before the request is sent, so it appears even
                        ' when the reply later fails or carries no records.
                        PROGRESS_HANDLER(RC_TITLE, "Downloading Records", Now)
                        '------------------------------------------------------------------------------------------------------------------------------------------------
                        CUS_SEND_REQUEST(CUS_REQUEST_URI, CUS_NONCE_URI, CUS_RECORDS,
                                         Async Sub(HTTP_RESPONSE As String, HTTP_ERR As Exception, HTTP_MAP_ARRAY As MAPPED_ARRAY)
                                             ' A transport error retries the same page. A reply is handed on, and its records,
                                             ' when it has any, are saved below; a page with no records ends the import.
                                             RC_RECORDS = CUS_PAGE_RECORDS(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, CALLBACK_HANDLER, PROGRESS_HANDLER, RC_TITLE, CUS_RETRY_PROCEDURE)
                                             ' Returning here happens before any connection is
                                             ' created, so neither a failed reply nor an empty
                                             ' page touches the local database.
                                             If RC_RECORDS Is Nothing Then Return
                                             '------------------------------------------------------------------------------------------------------------------------------------------------
                                             Using MRC_CONNECTION As New SqlClient.SqlConnection(GET_CONNECTION_STRING(PARENT_FORM, CALLBACK_HANDLER))
                                                 ' The enclosing Using disposes the connection on
                                                 ' every exit, including when a handler call inside
                                                 ' the Catch below throws.
                                                 Try
                                                     ' A failure to open, like any failure during the
                                                     ' save, lands in the Catch below. There it is
                                                     ' reported with the SQL prefix and is not passed to
                                                     ' the retry closure.
                                                     MRC_CONNECTION.Open()
                                                     ' The body runs at most once because it ends with
                                                     ' Exit Do. It is skipped when this title equals
                                                     ' _ACTIVE_TITLE with _ACTIVE_STATUS = 1 and
                                                     ' _ACTIVE_LINE = 0. In that case nothing is saved,
                                                     ' PAGE_INDEX stays put, no "CALL-IT-AGAIN!" is sent,
                                                     ' and the connection is just closed. RC_RECORDS
                                                     ' cannot be Nothing on entry, since the earlier
                                                     ' Return already handled that case.
                                                     Do Until RC_RECORDS Is Nothing OrElse (RC_TITLE = _ACTIVE_TITLE AndAlso _ACTIVE_STATUS = 1 AndAlso _ACTIVE_LINE = 0)
                                                         ' One transaction per page means all rows of the
                                                         ' page are committed together by the Commit below.
                                                         Dim MRC_SQL_TRANSACTION As SqlClient.SqlTransaction = MRC_CONNECTION.BeginTransaction
                                                         ' AwaitCLR receives an array with a single Sub that
                                                         ' runs the save, the page advance and the commit in
                                                         ' that order. The Await suspends this callback until
                                                         ' the task AwaitCLR returns has finished.
                                                         Await AwaitCLR({
                                                             Sub()
                                                                 ' CUS_SAVE writes the whole page through the shared
                                                                 ' connection and transaction. If it throws, neither
                                                                 ' the increment nor the Commit below is reached.
                                                                 Sql.Import._INV_NEWSTOCK_LINE.CUS_SAVE(RC_RECORDS, MRC_CONNECTION, MRC_SQL_TRANSACTION)
                                                                 ' The retry closure shares this variable, so a retry
                                                                 ' started after this line requests the next page
                                                                 ' rather than the one just saved.
                                                                 PAGE_INDEX += 1
                                                                 MRC_SQL_TRANSACTION.Commit()
                                                             End Sub
                                                         })
                                                         PROGRESS_HANDLER(RC_TITLE, "Record saved.", Now)
                                                         ' "CALL-IT-AGAIN!" reaches the caller through the
                                                         ' same handler as real errors, so the handler must
                                                         ' tell it apart by its message. With no handler,
                                                         ' nothing asks for a further page and the import
                                                         ' stops here.
                                                         If Not CALLBACK_HANDLER Is Nothing Then CALLBACK_HANDLER(New Exception("CALL-IT-AGAIN!"))
                                                         ' Only one page is handled per response; the caller
                                                         ' asks for the next one on "CALL-IT-AGAIN!".
                                                         Exit Do
                                                     Loop
                                                     ' Reached when the single pass ends or is skipped;
                                                     ' an exception from Close itself also goes to the
                                                     ' Catch below.
                                                     MRC_CONNECTION.Close()
                                                 Catch ex As Exception
                                                     ' The default category is SqlConnection. The Select
                                                     ' compares the exact runtime type, so only an
                                                     ' exception whose type is exactly SqlException
                                                     ' switches the category.
                                                     Dim EX_CONNECTION_TYPE As ExceptionConnectionTypeEnum = ExceptionConnectionTypeEnum.SqlConnection
                                                     Select Case ex.GetType()
                                                         Case GetType(SqlClient.SqlException)
                                                             EX_CONNECTION_TYPE = ExceptionConnectionTypeEnum.SqlClient_SqlException
                                                     End Select
                                                     Try
                                                         ' This second close attempt has its own empty Catch,
                                                         ' so a failure here cannot stop the error report
                                                         ' that follows.
                                                         If Not MRC_CONNECTION Is Nothing AndAlso MRC_CONNECTION.State <> ConnectionState.Closed Then MRC_CONNECTION.Close()
                                                     Catch
                                                     End Try
                                                     ' With no handler the error is shown as progress
                                                     ' instead, as a throw from inside the Async Sub would
                                                     ' reach no caller.
                                                     If Not CALLBACK_HANDLER Is Nothing Then
                                                         ' The handler receives a new Exception whose text is
                                                         ' "New Stock Line(SQL)", a line break, then the text
                                                         ' from GET_ERROR_MESSAGE. The original exception is
                                                         ' not attached, and CUS_RETRY_PROCEDURE is not
                                                         ' called, so the page is not retried.
                                                         CALLBACK_HANDLER(New Exception(RC_TITLE & "(SQL)" & vbNewLine & GET_ERROR_MESSAGE(ex, EX_CONNECTION_TYPE)))
                                                     Else
                                                         PROGRESS_HANDLER(RC_TITLE, RC_TITLE & "(SQL)" & vbNewLine & GET_ERROR_MESSAGE(ex, EX_CONNECTION_TYPE), Now)
                                                     End If
                                                 End Try
                                             End Using
                                         End Sub, PARENT_FORM, 20000)
                    Catch EX As Exception
                        ' This Catch handles exceptions raised while the parameters are built or
                        ' the request is started. They are logged at LOW level, shown as progress
                        ' with their raw message, and then passed to the retry closure.
                        VAR_REPORT_ERROR(EX, Toolkit.eLOG_LEVEL.LOW, False)
                        '--------------------------------------------------------
                        PROGRESS_HANDLER(RC_TITLE, EX.Message, Now)
                        ' The closure stores the retry result back into RETRY_COUNT; see its
                        ' declaration for how PAGE_INDEX and RETRY_COUNT are captured.
                        CUS_RETRY_PROCEDURE()
                    End Try
                End Sub
            End Class
            Public Class _INV_PRODUCT_BUNDLE
                ''' <summary>
                ''' Follows the same flow as the new stock line import. It reads product bundles
                ''' from the bundle endpoint and saves them through
                ''' Sql.Import._INV_PRODUCT_BUNDLE.CUS_SAVE.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(CALLBACK_HANDLER As Action(Of Exception), PROGRESS_HANDLER As Action(Of String, String, Date), PARENT_FORM As Form, PAGE_INDEX As Long, RETRY_COUNT As Integer)
                    ' The nonce URI is left empty here, unlike the new stock line import;
                    ' CUS_SIGNATURE_IDS is again empty.
                    Dim CUS_REQUEST_URI As String = SERVER_URL & "/Category/bundle/get", CUS_SIGNATURE_IDS As Long() = {}, CUS_NONCE_URI As String = ""

                    Dim RC_TITLE As String = "Product Bundle", RC_RECORDS As String() = Nothing, CUS_RECORDS As String = "", RC_BUSY As Integer = 0, RC_BATCH As Integer = 250
                    Dim CUS_RETRY_PROCEDURE As Action = Sub() RETRY_COUNT = CInt(Import.CUS_FAILURE_AND_RETRY(RC_TITLE, RETRY_COUNT, PARENT_FORM, Sub() CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT), PROGRESS_HANDLER))
                    Try
                        ' The request has three id filters that share one Long literal and one
                        ' quantity range whose bounds share one Double literal. It is ordered by
                        ' CAT_PRODBUNDLE_ID.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODBUNDLE_ID", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_MAIN", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_SUB", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODBUNDLE_QUANTITY_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODBUNDLE_QUANTITY_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODBUNDLE_STATUS", 0, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ORDER_FIELD", "CAT_PRODBUNDLE_ID", True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ORDER_TYPE", "ASC", True)
                        ' Worked example: PAGE_INDEX = 0 gives PARAM_SKIP = 0 and rows 1 to 250;
                        ' PAGE_INDEX = 1 gives PARAM_SKIP = 250 and rows 251 to 500.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_SKIP", CStr(CLng(RC_BATCH * PAGE_INDEX)), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_LIMIT", CStr(RC_BATCH), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ACCOUNT_USERNAME", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ACCOUNT_PASSWORD", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        PROGRESS_HANDLER(RC_TITLE, "Downloading Records", Now)
                        '------------------------------------------------------------------------------------------------------------------------------------------------
                        CUS_SEND_REQUEST(CUS_REQUEST_URI, CUS_NONCE_URI, CUS_RECORDS,
                                         Async Sub(HTTP_RESPONSE As String, HTTP_ERR As Exception, HTTP_MAP_ARRAY As MAPPED_ARRAY)
                                             ' A transport error retries the same page. A reply is handed on, and its records,
                                             ' when it has any, are saved below; a page with no records ends the import.
                                             RC_RECORDS = CUS_PAGE_RECORDS(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, CALLBACK_HANDLER, PROGRESS_HANDLER, RC_TITLE, CUS_RETRY_PROCEDURE)
                                             ' As in the first import, a Nothing result leaves
                                             ' before a connection is created.
                                             If RC_RECORDS Is Nothing Then Return
                                             '------------------------------------------------------------------------------------------------------------------------------------------------
                                             Using MRC_CONNECTION As New SqlClient.SqlConnection(GET_CONNECTION_STRING(PARENT_FORM, CALLBACK_HANDLER))
                                                 Try
                                                     MRC_CONNECTION.Open()
                                                     ' The same single-pass rule applies, and the
                                                     ' _ACTIVE_ check here compares against "Product
                                                     ' Bundle".
                                                     Do Until RC_RECORDS Is Nothing OrElse (RC_TITLE = _ACTIVE_TITLE AndAlso _ACTIVE_STATUS = 1 AndAlso _ACTIVE_LINE = 0)
                                                         Dim MRC_SQL_TRANSACTION As SqlClient.SqlTransaction = MRC_CONNECTION.BeginTransaction
                                                         Await AwaitCLR({
                                                             Sub()
                                                                 Sql.Import._INV_PRODUCT_BUNDLE.CUS_SAVE(RC_RECORDS, MRC_CONNECTION, MRC_SQL_TRANSACTION)
                                                                 ' This increment is visible only to this call's
                                                                 ' retry closure. The next page is fetched only when
                                                                 ' the caller reacts to "CALL-IT-AGAIN!".
                                                                 PAGE_INDEX += 1
                                                                 MRC_SQL_TRANSACTION.Commit()
                                                             End Sub
                                                         })
                                                         PROGRESS_HANDLER(RC_TITLE, "Record saved.", Now)
                                                         ' The continuation signal is sent only after the
                                                         ' Await has returned and the progress message has
                                                         ' been raised.
                                                         If Not CALLBACK_HANDLER Is Nothing Then CALLBACK_HANDLER(New Exception("CALL-IT-AGAIN!"))
                                                         Exit Do
                                                     Loop
                                                     MRC_CONNECTION.Close()
                                                 Catch ex As Exception
                                                     Dim EX_CONNECTION_TYPE As ExceptionConnectionTypeEnum = ExceptionConnectionTypeEnum.SqlConnection
                                                     Select Case ex.GetType()
                                                         Case GetType(SqlClient.SqlException)
                                                             EX_CONNECTION_TYPE = ExceptionConnectionTypeEnum.SqlClient_SqlException
                                                     End Select
                                                     Try
                                                         ' The close is retried in its own empty Catch, so
                                                         ' the report below always runs once this Catch is
                                                         ' reached.
                                                         If Not MRC_CONNECTION Is Nothing AndAlso MRC_CONNECTION.State <> ConnectionState.Closed Then MRC_CONNECTION.Close()
                                                     Catch
                                                     End Try
                                                     ' When the handler is Nothing, the error is shown
                                                     ' as progress instead.
                                                     If Not CALLBACK_HANDLER Is Nothing Then
                                                         ' The wrapped message starts with "Product
                                                         ' Bundle(SQL)". The page is not retried from here.
                                                         CALLBACK_HANDLER(New Exception(RC_TITLE & "(SQL)" & vbNewLine & GET_ERROR_MESSAGE(ex, EX_CONNECTION_TYPE)))
                                                     Else
                                                         PROGRESS_HANDLER(RC_TITLE, RC_TITLE & "(SQL)" & vbNewLine & GET_ERROR_MESSAGE(ex, EX_CONNECTION_TYPE), Now)
                                                     End If
                                                 End Try
                                             End Using
                                         End Sub, PARENT_FORM, 20000)
                    Catch EX As Exception
                        ' Set-up failures are logged at LOW level before the raw message is shown
                        ' and the retry closure runs.
                        VAR_REPORT_ERROR(EX, Toolkit.eLOG_LEVEL.LOW, False)
                        '--------------------------------------------------------
                        PROGRESS_HANDLER(RC_TITLE, EX.Message, Now)
                        CUS_RETRY_PROCEDURE()
                    End Try
                End Sub
            End Class
            Partial Public Class _INV_PRODUCT_PRICING
                ''' <summary>
                ''' Follows the same flow for product pricing. It reads from the prodprice endpoint
                ''' and saves through Sql.Import._INV_PRODUCT_PRICING.CUS_SAVE.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(CALLBACK_HANDLER As Action(Of Exception), PROGRESS_HANDLER As Action(Of String, String, Date), PARENT_FORM As Form, PAGE_INDEX As Long, RETRY_COUNT As Integer)
                    ' As with bundles, the nonce URI is left empty and no signature ids are set.
                    Dim CUS_REQUEST_URI As String = SERVER_URL & "/Category/prodprice/get", CUS_SIGNATURE_IDS As Long() = {}, CUS_NONCE_URI As String = ""

                    Dim RC_TITLE As String = "Product Pricing", RC_RECORDS As String() = Nothing, CUS_RECORDS As String = "", RC_BUSY As Integer = 0, RC_BATCH As Integer = 250
                    Dim CUS_RETRY_PROCEDURE As Action = Sub() RETRY_COUNT = CInt(Import.CUS_FAILURE_AND_RETRY(RC_TITLE, RETRY_COUNT, PARENT_FORM, Sub() CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT), PROGRESS_HANDLER))
                    Try
                        ' The filters cover the price record id, the price scheme id and the
                        ' product id, each with the same Long literal, plus one price range.
                        ' Ordering is by CAT_PRODPRICE_ID.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODPRICE_ID", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODPRICE_CAT_PRICESCME_ID", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODPRICE_CAT_PRODUCT_ID", -9223372036854700000, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODPRICE_PRICE_FROM", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODPRICE_PRICE_TO", -9.99999999999999E+15, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_CAT_PRODPRICE_STATUS", 0, True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ORDER_FIELD", "CAT_PRODPRICE_ID", True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ORDER_TYPE", "ASC", True)
                        ' Worked example: PAGE_INDEX = 2 gives PARAM_SKIP = 500 and PARAM_LIMIT =
                        ' 250, so rows 501 to 750 in id order are asked for.
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_SKIP", CStr(CLng(RC_BATCH * PAGE_INDEX)), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_LIMIT", CStr(RC_BATCH), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ACCOUNT_USERNAME", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        CUS_RECORDS = REF_ADD_PARAMETER(CUS_RECORDS, "PARAM_ACCOUNT_PASSWORD", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        PROGRESS_HANDLER(RC_TITLE, "Downloading Records", Now)
                        '------------------------------------------------------------------------------------------------------------------------------------------------
                        CUS_SEND_REQUEST(CUS_REQUEST_URI, CUS_NONCE_URI, CUS_RECORDS,
                                         Async Sub(HTTP_RESPONSE As String, HTTP_ERR As Exception, HTTP_MAP_ARRAY As MAPPED_ARRAY)
                                             ' A transport error retries the same page. A reply is handed on, and its records,
                                             ' when it has any, are saved below; a page with no records ends the import.
                                             RC_RECORDS = CUS_PAGE_RECORDS(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, CALLBACK_HANDLER, PROGRESS_HANDLER, RC_TITLE, CUS_RETRY_PROCEDURE)
                                             ' A Nothing result leaves here, so no connection is
                                             ' opened for a failed or empty reply.
                                             If RC_RECORDS Is Nothing Then Return
                                             '------------------------------------------------------------------------------------------------------------------------------------------------
                                             Using MRC_CONNECTION As New SqlClient.SqlConnection(GET_CONNECTION_STRING(PARENT_FORM, CALLBACK_HANDLER))
                                                 Try
                                                     MRC_CONNECTION.Open()
                                                     ' The body runs at most once; it is skipped when
                                                     ' "Product Pricing" is the active title with
                                                     ' _ACTIVE_STATUS = 1 and _ACTIVE_LINE = 0.
                                                     Do Until RC_RECORDS Is Nothing OrElse (RC_TITLE = _ACTIVE_TITLE AndAlso _ACTIVE_STATUS = 1 AndAlso _ACTIVE_LINE = 0)
                                                         Dim MRC_SQL_TRANSACTION As SqlClient.SqlTransaction = MRC_CONNECTION.BeginTransaction
                                                         Await AwaitCLR({
                                                             Sub()
                                                                 Sql.Import._INV_PRODUCT_PRICING.CUS_SAVE(RC_RECORDS, MRC_CONNECTION, MRC_SQL_TRANSACTION)
                                                                 ' Advanced after CUS_SAVE returns and before Commit,
                                                                 ' so a retry triggered later asks for the following
                                                                 ' page.
                                                                 PAGE_INDEX += 1
                                                                 MRC_SQL_TRANSACTION.Commit()
                                                             End Sub
                                                         })
                                                         PROGRESS_HANDLER(RC_TITLE, "Record saved.", Now)
                                                         ' The caller must recognise this message to request
                                                         ' the next page; without a handler the import ends
                                                         ' after this page.
                                                         If Not CALLBACK_HANDLER Is Nothing Then CALLBACK_HANDLER(New Exception("CALL-IT-AGAIN!"))
                                                         Exit Do
                                                     Loop
                                                     MRC_CONNECTION.Close()
                                                 Catch ex As Exception
                                                     Dim EX_CONNECTION_TYPE As ExceptionConnectionTypeEnum = ExceptionConnectionTypeEnum.SqlConnection
                                                     Select Case ex.GetType()
                                                         Case GetType(SqlClient.SqlException)
                                                             ' Only an exception whose type is exactly
                                                             ' SqlException gets this category; every other
                                                             ' exception keeps SqlConnection.
                                                             EX_CONNECTION_TYPE = ExceptionConnectionTypeEnum.SqlClient_SqlException
                                                     End Select
                                                     Try
                                                         If Not MRC_CONNECTION Is Nothing AndAlso MRC_CONNECTION.State <> ConnectionState.Closed Then MRC_CONNECTION.Close()
                                                     Catch
                                                     End Try
                                                     ' The error is wrapped with the "Product
                                                     ' Pricing(SQL)" prefix before it is passed to the
                                                     ' handler or, without one, shown as progress.
                                                     If Not CALLBACK_HANDLER Is Nothing Then
                                                         CALLBACK_HANDLER(New Exception(RC_TITLE & "(SQL)" & vbNewLine & GET_ERROR_MESSAGE(ex, EX_CONNECTION_TYPE)))
                                                     Else
                                                         PROGRESS_HANDLER(RC_TITLE, RC_TITLE & "(SQL)" & vbNewLine & GET_ERROR_MESSAGE(ex, EX_CONNECTION_TYPE), Now)
                                                     End If
                                                 End Try
                                             End Using
                                         End Sub, PARENT_FORM, 20000)
                    Catch EX As Exception
                        ' Failures in building the request or starting it are logged here. They
                        ' are then shown as progress and sent to the retry closure, which re-runs
                        ' this import with its current page index and retry count.
                        VAR_REPORT_ERROR(EX, Toolkit.eLOG_LEVEL.LOW, False)
                        '--------------------------------------------------------
                        PROGRESS_HANDLER(RC_TITLE, EX.Message, Now)
                        CUS_RETRY_PROCEDURE()
                    End Try
                End Sub
            End Class
        End Class
    End Class
End Class
