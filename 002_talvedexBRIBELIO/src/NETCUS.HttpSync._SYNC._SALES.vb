' Uploads sales rows read from the local database to the server, then marks them synchronized once
' the server accepts them. CUS_SYNCHRONIZER first runs RECEIPT_SYNC on a worker thread.
' RECEIPT_SYNC reads the rows and flattens them into one parameter string of repeated array-style
' names. That string is then posted to the sales sync endpoint, and the reply goes to
' WHILE_FINISH. WHILE_FINISH hands it to CUS_SYNC_RESULT with a routine that marks rows and with
' RETRY_ACTION. CUS_DATASET and the parameter string are captured by these lambdas, so the marking
' step walks the same rows that were serialized.
Imports NETLIB
Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class _SYNC
            Public Class _SALES
                ''' <summary>
                ''' This is an Async Sub, so callers cannot await it, and outcomes reach them only
                ''' through CALLBACK_HANDLER and PROGRESS_HANDLER. RETRY_COUNT carries the attempt
                ''' count from one call of this method to the next.
                ''' </summary>
                Public Shared Async Sub CUS_SYNCHRONIZER(ByVal CALLBACK_HANDLER As Action(Of Exception) _
                                                         , ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime) _
                                                         , ByVal PARENT_FORM As Form _
                                                         , ByVal RETRY_COUNT As Integer)
                    ' This label goes to the retry helper and to progress reports, and it names
                    ' this sync in their messages.
                    Dim PROGRESS_LABEL As String = "Sales"
                    ' Incremented once per row while the request is built, and again once per row
                    ' while rows are marked after success.
                    Dim HTTP_RESULT_DATA As Integer = 0
                    Try
                        ' The lambdas below assign this variable through the closure, so the
                        ' string built on the worker thread is visible to the send call after the
                        ' Await.
                        Dim SB_COMBINED_RESPONSE As String = ""
                        ' Shared by the gathering lambda and the marking lambda. Marking depends
                        ' on it being the dataset whose rows were put into the request.
                        Dim CUS_DATASET As DataSet = Nothing
                        ''----------------------------------------------------------------------------------------
                        Dim RETRY_ACTION As Action = Sub()
                                                         ' The retry decision is left to
                                                         ' CUS_FAILURE_AND_RETRY, which receives a lambda
                                                         ' that re-enters this method. The lambda captures
                                                         ' the RETRY_COUNT variable itself, not its value at
                                                         ' creation. A re-entry therefore reads the count as
                                                         ' it stands when the lambda runs, including the
                                                         ' value stored here from the helper's result.
                                                         RETRY_COUNT = CInt(NETCUS.HttpSync._SYNC.CUS_FAILURE_AND_RETRY(PROGRESS_LABEL, RETRY_COUNT, PARENT_FORM, Sub() CUS_SYNCHRONIZER(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, RETRY_COUNT), PROGRESS_HANDLER))
                                                     End Sub
                        ''----------------------------------------------------------------------------------------
                        Dim RECEIPT_SYNC As Action = Sub()
                                                         ' Runs inside Task.Run, so the database read and the
                                                         ' string building happen off the form's thread.
                                                         CUS_DATASET = Sql._SYNC._SALES.CUS_SYNCHRONIZER(Nothing, Nothing)
                                                         ' With no rows nothing is appended, and the
                                                         ' parameter string stays empty.
                                                         If NETCLASS.NETRC._DATASET.REF_EMPTY(CUS_DATASET) = False Then
                                                             Using DSR As DataTableReader = CUS_DATASET.CreateDataReader
                                                                 While DSR.Read
                                                                     ' Each row appends the same names with a trailing
                                                                     ' [], so each name forms a list and the Nth entry of
                                                                     ' every list comes from the Nth row. For example,
                                                                     ' with two rows PARAM_REC_SALE_COUNT[] appears
                                                                     ' twice, the first time for row one. The sale ID is
                                                                     ' the fixed -1, not a column value.
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_ID[]", -1, True)
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_COUNT[]", DSR("REC_TRANS_COUNT"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_CANCEL_ITEM[]", DSR("REC_CANCEL_ITEM"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_CANCEL_TRANS[]", DSR("REC_CANCEL_TRANSACTION"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_TOTAL[]", DSR("REC_TRANS_TOTAL"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_DISCOUNT[]", DSR("REC_TRANS_DISCOUNT"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_SALE_TAX[]", DSR("REC_TRANS_SALE_TAX"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_VATABLE[]", DSR("REC_SALE_VATABLE"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_TAX_EXEMPT[]", DSR("REC_TRANS_TAX_EXEMPT"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_NON_VAT[]", DSR("REC_TRANS_NON_VAT"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_ZERO_RATED[]", DSR("REC_TRANS_ZERO_RATED"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_DATE[]", DSR("REC_TRANS_DATE"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_PAY_CHECK[]", DSR("REC_PAYMENT_CHECK"))
                                                                     ' Parameter names do not always match column names.
                                                                     ' The credit parameter is filled from
                                                                     ' REC_PAYMENT_CARD, so renaming either side needs
                                                                     ' care.
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_PAY_CREDIT[]", DSR("REC_PAYMENT_CARD"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_PAY_LOYALTY[]", DSR("REC_PAYMENT_LOYALTY"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_PAY_VOUCHER[]", DSR("REC_PAYMENT_VOUCHER"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_PAY_OTHER[]", DSR("REC_PAYMENT_OTHER"))
                                                                     ' Workstation fields are repeated on every row
                                                                     ' rather than sent once.
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_WORKSTATION_ID[]", DSR("REC_WORKSTATION_ID"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_WORKSTATION_NAME[]", DSR("REC_WORKSTATION_NAME"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_WORKSTATION_SERIAL[]", DSR("REC_WORKSTATION_SERIAL"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_WORKSTATION_PERMIT[]", DSR("REC_WORKSTATION_PERMIT"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_WORKSTATION_MIN[]", DSR("REC_WORKSTATION_MIN"))
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_WORKSTATION_DATE_ISSUE[]", DSR("REC_WORKSTATION_DATE_ISSUE"))
                                                                     ' Status is the fixed value 2 for every row. Like
                                                                     ' the sale ID, it is not read from the dataset.
                                                                     SB_COMBINED_RESPONSE = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(SB_COMBINED_RESPONSE, "PARAM_REC_SALE_STATUS[]", 2, True)
                                                                     HTTP_RESULT_DATA += 1

                                                                 End While
                                                             End Using
                                                         End If

                                                     End Sub
                        ''----------------------------------------------------------------------------------------
                        ''----------------------------------------------------------------------------------------
                        Dim WHILE_FINISH As Action(Of String, Exception, NETLIB.NETCLASS.Toolkit._ARRAY.MAPPED_ARRAY) = Sub(HTTP_RESPONSE As String, HTTP_ERR As Exception, HTTP_MAP_ARRAY As NETLIB.NETCLASS.Toolkit._ARRAY.MAPPED_ARRAY)
                                                                                                                                   ''SYNCHRONIZED ALL DOCUMENTS SUCCEED.
                                                                                                                                   ' Only an answer with IS_SUCCESS TRUE marks the rows; anything else leaves them
                                                                                                                                   ' pending and retries (CUS_SYNC_RESULT).
                                                                                                                                   CUS_SYNC_RESULT(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, Sub()
                                                                                                                                                      ' A new reader restarts from the first row of the
                                                                                                                                                      ' same dataset, so no second query runs between
                                                                                                                                                      ' sending and marking.
                                                                                                                                                      Using DSR As DataTableReader = CUS_DATASET.CreateDataReader
                                                                                                                                                          While DSR.Read
                                                                                                                                                              ' Each row is marked using its REC_TRANS_DATE and
                                                                                                                                                              ' REC_TRANS_LAST_UPDATE values.
                                                                                                                                                              ' REC_TRANS_LAST_UPDATE is read only here and is not
                                                                                                                                                              ' part of the request.
                                                                                                                                                              Sql._SYNC._SALES.CUS_SYNCHRONIZED(DSR("REC_TRANS_DATE"), DSR("REC_TRANS_LAST_UPDATE"), Nothing, Nothing)
                                                                                                                                                              HTTP_RESULT_DATA += 1
                                                                                                                                                          End While
                                                                                                                                                      End Using
                                                                                                                                                   End Sub, CALLBACK_HANDLER, PROGRESS_HANDLER, PROGRESS_LABEL, RETRY_ACTION)
                                                                                                                               End Sub
                        ''----------------------------------------------------------------------------------------
                        Await Task.Run(RECEIPT_SYNC)
                        ' Runs after the Await, so the parameter string is complete, and the
                        ' response is delivered to WHILE_FINISH. An empty dataset still produces
                        ' this request, with an empty parameter string.
                        NETCLASS.NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(NETCLASS.NETSET.SERVER_URL & "/Category/sales/sync", "", SB_COMBINED_RESPONSE, WHILE_FINISH, PARENT_FORM, 20000)
                        ''----------------------------------------------------------------------------------------
                    Catch ex As Exception
                        ' Errors from the query, from building the parameters or from starting the
                        ' request land here. The message is shown to the user before the callback
                        ' is told, and this path makes no retry.
                        MsgBox(ex.Message)
                        ' The ?. call skips the notification when no handler was given.
                        CALLBACK_HANDLER?.Invoke(ex)
                    End Try
                End Sub
            End Class
        End Class
    End Class
End Class
