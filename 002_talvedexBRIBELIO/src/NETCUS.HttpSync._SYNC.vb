' Downloads unit-of-measure conversion records page by page and uploads pending cash break-down
' and product records. Each operation follows the same path: it builds form parameters, sends them
' through CUS_SEND_REQUEST with a 20000 timeout, and hands the answer to a save or result routine.
' If building, sending or the answer fails, a per-call closure calls CUS_FAILURE_AND_RETRY. That
' routine schedules the same entry point again after a growing delay. Each entry point keeps its
' retry count in a captured local and passes it to the rescheduled call, so the count survives
' across attempts without any shared field.
Imports NETLIB.NETCLASS.NETCC._HTTP_BRIDGE
Imports NETLIB.NETCLASS.NETRC.RecordCrypto
Imports NETLIB.NETCLASS.NETRC.AppConfig
Imports NETLIB.NETCLASS.NETRC.HttpParams
Imports NETLIB.NETCLASS.NETRC._THREAD
Imports NETLIB.NETCLASS.NETRC._DATASET
Imports NETLIB.NETCLASS.NETSET
Imports NETLIB.NETCLASS.Toolkit._ARRAY
Imports NETLIB.NETCLASS.Toolkit.Logger

Partial Public Class NETCUS


    Partial Public Class HttpSync


        Partial Public Class Import

            ''' <summary>
            ''' Fetches one page of UoM conversions at a time and passes it to the Sql import
            ''' routine for saving.
            ''' </summary>
            Public Class _INV_UOM_CONVESION

                ''' <summary>
                ''' PAGE_INDEX is zero-based and selects which block of PAGE_LIMIT rows the server
                ''' skips to. RETRY_COUNT is the number of failed attempts so far, and it sets the
                ''' length of the next retry delay.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(ByVal CALLBACK_HANDLER As Action(Of Exception),
                                            ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime),
                                            ByVal PARENT_FORM As Form,
                                            ByVal PAGE_INDEX As Long,
                                            ByVal RETRY_COUNT As Integer)
                    Dim HTTP_URL As String = SERVER_URL _
                                       & "/Category/uomconvert/get"
                    Dim MAPPED_DATA_ID_ARRAY(-1) As Long
                    Dim HTTP_REQUEST As String = ""
                    Dim PROGRESS_LABEL As String = "UoM Conversion"
                    Dim RESPONSE_DATA As String() = Nothing

                    Dim POST_FIELDS As String = ""
                    Dim PAGE_SIZE As Integer = 0
                    ' Page size, which also sets the skip offset below. For example, PAGE_INDEX 2
                    ' gives PARAM_SKIP 250 * 2 = 500 and PARAM_LIMIT 250, so rows 501 to 750 in
                    ' CAT_UOMCONV_ID order are requested.
                    Dim PAGE_LIMIT As Integer = 250
                    ' The rescheduled call passes the same PAGE_INDEX, so a failure repeats the
                    ' page that failed instead of skipping it. The inner lambda reads the captured
                    ' RETRY_COUNT when it runs, not when it is created. If it runs after the
                    ' assignment here completes, it carries the incremented count into the next
                    ' attempt.
                    Dim FAILURE_RETRY_HANDLER As Action =
                           Sub()
                               RETRY_COUNT =
                                   CUS_FAILURE_AND_RETRY(PROGRESS_LABEL,
                                    RETRY_COUNT,
                                    PARENT_FORM,
                                    Sub() CUS_IMPORT(CALLBACK_HANDLER,
                                                     PROGRESS_HANDLER,
                                                     PARENT_FORM,
                                                     PAGE_INDEX,
                                                     RETRY_COUNT),
                                    PROGRESS_HANDLER)
                           End Sub

                    Try

                        ' Each filter parameter is added with the same fixed value and the same
                        ' trailing flag. Only the status filter differs, with 0.
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_ID", -9223372036854700000, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_CAT_UOM_ID", -9223372036854700000, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_CAT_PRODUCT_ID", -9223372036854700000, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_TOQTY_FROM", -9999999999999990.0, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_TOQTY_TO", -9999999999999990.0, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_PRICE_FROM", -9999999999999990.0, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_PRICE_TO", -9999999999999990.0, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_BYQTY_FROM", -9999999999999990.0, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_BYQTY_TO", -9999999999999990.0, True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_CAT_UOMCONV_STATUS", 0, True)

                        ' system fields
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_ORDER_FIELD", "CAT_UOMCONV_ID", True)
                        ' Ordering by the id in ascending order gives a fixed row order across
                        ' requests, which the skip and limit paging depends on to avoid gaps or
                        ' repeats between pages.
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_ORDER_TYPE", "ASC", True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_SKIP", (PAGE_LIMIT * PAGE_INDEX), True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_LIMIT", PAGE_LIMIT, True)

                        ' account details
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_ACCOUNT_USERNAME", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        POST_FIELDS = REF_ADD_PARAMETER(POST_FIELDS, "PARAM_ACCOUNT_PASSWORD", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)

                        PROGRESS_HANDLER(PROGRESS_LABEL, "Downloading Records", Now)
                        ' The response lambda is Async Sub, so CUS_SEND_REQUEST does not wait for
                        ' the page to be saved. An exception raised inside it does not reach the
                        ' Catch below. The lambda passes the Sql save routine, the caller's
                        ' callbacks and the retry closure to CUS_SAVE_PAGE.
                        CUS_SEND_REQUEST(HTTP_URL, HTTP_REQUEST, POST_FIELDS,
                                   Async Sub(HTTP_RESPONSE As String,
                                       HTTP_ERR As Exception,
                                       HTTP_MAP_ARRAY As MAPPED_ARRAY)
                                       Await CUS_SAVE_PAGE(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, AddressOf Sql.Import._INV_UOM_CONVERSION.CUS_SAVE, CALLBACK_HANDLER, PROGRESS_HANDLER, PROGRESS_LABEL, FAILURE_RETRY_HANDLER)
                                   End Sub,
                                   PARENT_FORM, 20000)

                    Catch ex As Exception
                        ' Reached when parameter building or the synchronous part of the send
                        ' throws. The error is logged at low level, shown under the progress
                        ' label, and the same page is scheduled again.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER(PROGRESS_LABEL, ex.Message, Now)
                        FAILURE_RETRY_HANDLER()
                    End Try
                End Sub


            End Class


        End Class
        Partial Public Class _SYNC

            ''' <summary>
            ''' Returns the new retry count, and the caller must store it. The count rises only
            ''' while it is 60 or less, so it tops out at 61. The delay is count * 10 seconds: a
            ''' first failure (0 -&gt; 1) waits 10 s (10000 ms), and from the 61st failure on every
            ''' wait is 610 s.
            ''' </summary>
            Private Shared Function CUS_FAILURE_AND_RETRY(ByVal PROGRESS_LABEL As String,
                                                          ByVal RETRY_COUNT As Integer,
                                                          ByVal PARENT_FORM As Form,
                                                          ByVal CALLBACK_METHOD As Action,
                                                          ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime))

                If RETRY_COUNT <= 60 Then RETRY_COUNT += 1
                PROGRESS_HANDLER.Invoke(PROGRESS_LABEL, "-- Request Failed --", Now)
                PROGRESS_HANDLER.Invoke(PROGRESS_LABEL, "System will retry in " & (RETRY_COUNT * 10).ToString & " seconds", Now)
                REF_POST_DELAYED(CALLBACK_METHOD, (RETRY_COUNT * 10 * 1000), PARENT_FORM)
                Return RETRY_COUNT
            End Function

            ''' <summary>
            ''' One upload's answer. Only IS_SUCCESS TRUE runs SUCCESS_ACTION (which marks the rows),
            ''' reports "Records synchronized." and calls CALLBACK_HANDLER(Nothing); a transport error or
            ''' any other answer leaves the rows pending and runs RETRY_ACTION.
            ''' </summary>
            Private Shared Sub CUS_SYNC_RESULT(ByVal HTTP_RESPONSE As String, ByVal HTTP_ERR As Exception, ByVal HTTP_MAP_ARRAY As MAPPED_ARRAY,
                                               ByVal SUCCESS_ACTION As Action, ByVal CALLBACK_HANDLER As Action(Of Exception),
                                               ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime), ByVal PROGRESS_LABEL As String, ByVal RETRY_ACTION As Action)
                Try
                    ' Rethrowing the transport error sends it through the same Catch as a rejected
                    ' answer, so both cases log, report and retry the same way.
                    If HTTP_ERR IsNot Nothing Then Throw HTTP_ERR
                    ' The success test is an exact string match on "TRUE". A missing map is
                    ' treated as failure, and the raw response text becomes the exception message,
                    ' so the server's reply is what shows in progress.
                    If HTTP_MAP_ARRAY Is Nothing OrElse HTTP_MAP_ARRAY.VAR_READ_AS_STRING("IS_SUCCESS") <> "TRUE" Then Throw New Exception(HTTP_RESPONSE)
                    SUCCESS_ACTION()
                    PROGRESS_HANDLER(PROGRESS_LABEL, "Records synchronized.", Now)
                    CALLBACK_HANDLER(Nothing)
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                    PROGRESS_HANDLER(PROGRESS_LABEL, ex.Message, Now)
                    RETRY_ACTION()
                End Try
            End Sub

            ''' <summary>
            ''' Uploads cash break-down rows that have not yet been sent, and marks them
            ''' synchronized once the server accepts them.
            ''' </summary>
            Public Class _CASH_BREAK_DOWN


                Public Shared Async Sub CUS_SYNCHRONIZER(ByVal CALLBACK_HANDLER As Action(Of Exception),
                                                       ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime),
                                                       ByVal PARENT_FORM As Form,
                                                       ByVal RETRY_COUNT As Integer)
                    Dim HTTP_URL As String = SERVER_URL _
                                       & "/Category/cashbreakdown/sync"
                    Dim MAPPED_DATA_ID_ARRAY(-1) As Long
                    Dim HTTP_REQUEST As String = ""
                    Dim PROGRESS_LABEL As String = "Cash Break-down"
                    Dim COUNT As Integer = 0
                    Dim SELECTED_RECORDS As DataSet = Nothing
                    ' Holds the LAST_MODIFIED_DATE of the last row with a positive id that the
                    ' reader visits. The success handler passes it to mark rows as synchronized.
                    ' If no such row is read, it keeps DateTime's default value.
                    Dim SYNCHRONIZED_DATE As DateTime
                    Dim FAILURE_RETRY_HANDLER As Action =
                        Sub()

                            RETRY_COUNT =
                                CUS_FAILURE_AND_RETRY(PROGRESS_LABEL,
                                                      RETRY_COUNT,
                                                      PARENT_FORM,
                                                      Sub() CUS_SYNCHRONIZER(CALLBACK_HANDLER,
                                                                             PROGRESS_HANDLER,
                                                                             PARENT_FORM,
                                                                             RETRY_COUNT),
                                                      PROGRESS_HANDLER)
                        End Sub
                    Dim SUCCESS_OPERATION_HANDLER As Action =
                        Sub()
                            ' Runs only from CUS_SYNC_RESULT after IS_SUCCESS is "TRUE", so rows
                            ' stay pending whenever the upload is not confirmed.
                            Sql._SYNC._CASH_BREAK_DOWN.CUS_SYNCHRONIZED(SYNCHRONIZED_DATE, Nothing, Nothing)
                        End Sub
                    Try

                        ' Reads the rows waiting to be uploaded. An empty result skips the loop
                        ' but still sends the request below with an empty parameter string.
                        SELECTED_RECORDS = Sql._SYNC._CASH_BREAK_DOWN.CUS_SYNCHRONIZER(Nothing, Nothing)
                        If REF_EMPTY(SELECTED_RECORDS) = False Then
                            Using RECORDS_READER As DataTableReader = SELECTED_RECORDS.CreateDataReader
                                While RECORDS_READER.Read
                                    ' Rows whose id is not positive add no parameters, yet COUNT
                                    ' still counts them.
                                    If RECORDS_READER("REC_CASHBD_ID") > 0 Then
                                        ' The "[]" suffix repeats each name once per row. Every
                                        ' qualifying row appends the same fields in the same
                                        ' order, so position i in each array refers to the same
                                        ' row.
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_ID[]", -9223372036854700000, True)
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_ORIGINAL_ID[]", RECORDS_READER("REC_CASHBD_ORIGINAL_ID"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_1K[]", RECORDS_READER("REC_CASHBD_1K"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_5C[]", RECORDS_READER("REC_CASHBD_5C"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_2C[]", RECORDS_READER("REC_CASHBD_2C"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_1C[]", RECORDS_READER("REC_CASHBD_1C"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_5X[]", RECORDS_READER("REC_CASHBD_5X"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_2X[]", RECORDS_READER("REC_CASHBD_2X"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_1X[]", RECORDS_READER("REC_CASHBD_1X"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_5I[]", RECORDS_READER("REC_CASHBD_5I"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_1I[]", RECORDS_READER("REC_CASHBD_1I"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_CENT[]", RECORDS_READER("REC_CASHBD_CENT"))
                                        HTTP_REQUEST = REF_ADD_PARAMETER(HTTP_REQUEST, "PARAM_REC_CASHBD_STATUS[]", 2, True)
                                        ' Overwritten on each qualifying row, so the value from
                                        ' the last row in the query's order is used for marking.
                                        SYNCHRONIZED_DATE = RECORDS_READER("LAST_MODIFIED_DATE")
                                    End If
                                    COUNT += 1
                                End While
                            End Using
                        End If

                        ' The accumulated row parameters go in the post-fields argument, and the
                        ' request argument is empty.
                        CUS_SEND_REQUEST(HTTP_URL, "", HTTP_REQUEST,
                                   Sub(HTTP_RESPONSE As String,
                                       HTTP_ERR As Exception,
                                       HTTP_MAP_ARRAY As MAPPED_ARRAY)
                                       ' CUS_SYNC_RESULT decides between marking the rows and
                                       ' scheduling a retry, based on the transport error and the
                                       ' IS_SUCCESS field.
                                       CUS_SYNC_RESULT(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, SUCCESS_OPERATION_HANDLER, CALLBACK_HANDLER, PROGRESS_HANDLER, PROGRESS_LABEL, FAILURE_RETRY_HANDLER)
                                   End Sub,
                                   PARENT_FORM, 20000)

                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER(PROGRESS_LABEL, ex.Message, Now)
                        FAILURE_RETRY_HANDLER()
                    End Try
                End Sub
            End Class

            Partial Public Class _PRODUCT

                ''' <summary>
                ''' Hands parameter building, response handling and row marking to a
                ''' ProductSyncState object. This method only wires the state together, sends the
                ''' request and schedules retries when a synchronous step throws.
                ''' </summary>
                Public Shared Async Sub CUS_SYNCHRONIZER(ByVal CALLBACK_HANDLER As Action(Of Exception),
                                                       ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime),
                                                       ByVal PARENT_FORM As Form,
                                                       ByVal RETRY_COUNT As Integer)
                    Dim HTTP_URL As String = SERVER_URL _
                                       & "/Category/product/sync"
                    Dim MAPPED_DATA_ID_ARRAY(-1) As Long
                    Dim HTTP_REQUEST As String = ""
                    Dim PROGRESS_LABEL As String = "Category Product"
                    Dim COUNT As Integer = 0
                    Dim SELECTED_RECORDS As DataSet = Nothing

                    Dim FAILURE_RETRY_HANDLER As Action =
                        Sub()
                            RETRY_COUNT =
                                CUS_FAILURE_AND_RETRY(PROGRESS_LABEL,
                                                      RETRY_COUNT,
                                                      PARENT_FORM,
                                                      Sub() CUS_SYNCHRONIZER(CALLBACK_HANDLER,
                                                                             PROGRESS_HANDLER,
                                                                             PARENT_FORM,
                                                                             RETRY_COUNT),
                                                      PROGRESS_HANDLER)
                        End Sub
                    ' The state receives the caller's callbacks, form, progress label (as
                    ' Endpoint) and current retry count, so its methods can report progress and
                    ' call back on their own.
                    Dim STATE As New ProductSyncState With {.ErrorCallback = CALLBACK_HANDLER, .ProgressCallback = PROGRESS_HANDLER,
                                                            .ParentForm = PARENT_FORM, .Endpoint = PROGRESS_LABEL, .RetryCount = RETRY_COUNT}
                    ' This marks each product row that was read as synchronized, with its own id
                    ' and dates.
                    Dim SUCCESS_OPERATION_HANDLER As Action =
                        Sub()
                            STATE.SyncProductRecords()
                        End Sub
                    Try
                        ' Set before the request is sent, so the handler is already in place when
                        ' HandleResponse runs.
                        STATE.CompletionHandler = SUCCESS_OPERATION_HANDLER
                        ' Must run before ParamString is read on the next line, since the send
                        ' uses whatever parameter string the state holds at that moment.
                        STATE.BuildProductParams()
                        CUS_SEND_REQUEST(HTTP_URL, "", STATE.ParamString, AddressOf STATE.HandleResponse, PARENT_FORM, 20000)
                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER(PROGRESS_LABEL, ex.Message, Now)
                        FAILURE_RETRY_HANDLER()
                    End Try
                End Sub

            End Class
        End Class
    End Class

End Class
