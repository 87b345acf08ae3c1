' Nested partial classes hold the state of one shift upload run. BuildRequestParameters reads
' pending shift rows through the Sql-side synchronizer and appends each qualifying row's fields to
' Endpoint, counting the rows and keeping the last row's modified date. Synchronize hands the
' callbacks, form and attempt count to the HTTP-side shift synchronizer. RetryFailedSync sends a
' failure through the shared retry helper, with Synchronize as the action to repeat.
' NotifyShiftSynchronized passes the kept date to the Sql side. Because one object carries this
' state through every call, BuildRequestParameters must run before NotifyShiftSynchronized, or
' LastModified is still the default Date.
Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class _SYNC
            Partial Public Class _SHIFT
                ''' <summary>
                ''' Per-run state for one shift upload: the request body built from pending shift
                ''' rows (Endpoint, not an address), the progress label (Endpoint2), the retry count,
                ''' and the cut-off date later used to mark the shifts as synchronized.
                ''' </summary>
                Friend Class ShiftRunState
                    ''' <summary>
                    ''' Number of rows appended by BuildRequestParameters; it stays at zero when the
                    ''' data set is empty or no row has a positive shift count.
                    ''' </summary>
                    Public RecordCount As Integer
                    Public CallbackHandler As Action(Of Exception)
                    ''' <summary>
                    ''' Modified date of the last appended row, in reader order; it is later handed
                    ''' to the Sql side as the sync cut-off.
                    ''' </summary>
                    Public LastModified As Date
                    Public Endpoint As String
                    ''' <summary>
                    ''' Form handed to both the synchronizer and the retry helper.
                    ''' </summary>
                    Public OwnerForm As Form
                    ''' <summary>
                    ''' Completion callback, passed unchanged to both the synchronizer and the retry
                    ''' helper.
                    ''' </summary>
                    Public OnComplete As Action(Of String, String, Date)
                    Public Endpoint2 As String
                    Public ShiftData As DataSet
                    Public OnSuccess As Action
                    ''' <summary>
                    ''' Attempt count; the retry helper's result replaces it after each failure.
                    ''' </summary>
                    Public AttemptCount As Integer

                    Public Sub RetryFailedSync()
                        ' The current count goes into the helper, and the returned value,
                        ' converted with CInt, becomes the new count. Synchronize is passed as a
                        ' delegate so the helper can start the same run again with the same state
                        ' object.
                        AttemptCount = CInt(NETCUS.HttpSync._SYNC.CUS_FAILURE_AND_RETRY(Endpoint2, AttemptCount, OwnerForm, New Action(AddressOf Synchronize), OnComplete))
                    End Sub

                    Public Sub Synchronize()
                        ' Only the callbacks, the form and the attempt count are passed on, not
                        ' Endpoint, so whatever uses the request body has to reach it some other
                        ' way.
                        NETCUS.HttpSync._SYNC._SHIFT.CUS_SYNCHRONIZER(CallbackHandler, OnComplete, OwnerForm, AttemptCount)
                    End Sub

                    ''' <summary>
                    ''' Each call appends to whatever Endpoint and RecordCount already hold, so a
                    ''' new instance yields one body per run.
                    ''' </summary>
                    Public Sub BuildRequestParameters()
                        'check for uploadable
                        ShiftData = NETCUS.Sql._SYNC._SHIFT.CUS_SYNCHRONIZER(Nothing, Nothing)
                        ' When the data set is empty, nothing is changed: Endpoint, RecordCount
                        ' and LastModified keep their earlier values.
                        If NETLIB.NETCLASS.NETRC._DATASET.REF_EMPTY(ShiftData) = False Then
                            ' The Using block disposes the reader even if adding a parameter
                            ' throws.
                            Using HTTP_SYNC_READER As DataTableReader = ShiftData.CreateDataReader
                                Do While HTTP_SYNC_READER.Read()
                                    ' Rows whose shift count is not above zero are skipped whole.
                                    ' They add no parameters and do not move LastModified or
                                    ' RecordCount.
                                    If HTTP_SYNC_READER("REC_SHIFT_COUNT") > 0 Then
                                        ' Every qualifying row adds the same bracketed keys in the
                                        ' same order, so the nth value under each key belongs to
                                        ' the same shift. This first key gets a fixed number
                                        ' rather than a column value, with the extra flag set to
                                        ' True.
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_ID[]", -9223372036854700000, True)
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_CBD_ORIGINAL_ID[]", HTTP_SYNC_READER("REC_SHIFT_CBD_ORIGINAL_ID"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_CASHIER[]", HTTP_SYNC_READER("REC_SHIFT_CASHIER"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_BEGIN[]", HTTP_SYNC_READER("REC_SHIFT_BEGIN"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_END[]", HTTP_SYNC_READER("REC_SHIFT_END"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_COUNT[]", HTTP_SYNC_READER("REC_SHIFT_COUNT"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_CANCEL_ITEM[]", HTTP_SYNC_READER("REC_SHIFT_CANCEL_ITEM"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_CANCEL_TRANS[]", HTTP_SYNC_READER("REC_SHIFT_CANCEL_TRANS"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_TOTAL[]", HTTP_SYNC_READER("REC_SHIFT_TOTAL"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_DISCOUNT[]", HTTP_SYNC_READER("REC_SHIFT_DISCOUNT"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_SALE_TAX[]", HTTP_SYNC_READER("REC_SHIFT_SALE_TAX"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_VATABLE[]", HTTP_SYNC_READER("REC_SHIFT_VATABLE"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_TAX_EXEMPT[]", HTTP_SYNC_READER("REC_SHIFT_TAX_EXEMPT"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_NON_VAT[]", HTTP_SYNC_READER("REC_SHIFT_NON_VAT"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_ZERO_RATED[]", HTTP_SYNC_READER("REC_SHIFT_ZERO_RATED"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_PAY_CREDIT[]", HTTP_SYNC_READER("REC_SHIFT_PAY_CREDIT"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_PAY_CHECK[]", HTTP_SYNC_READER("REC_SHIFT_PAY_CHECK"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_PAY_LOYALTY[]", HTTP_SYNC_READER("REC_SHIFT_PAY_LOYALTY"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_PAY_VOUCHER[]", HTTP_SYNC_READER("REC_SHIFT_PAY_VOUCHER"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_PAY_OTHER[]", HTTP_SYNC_READER("REC_SHIFT_PAY_OTHER"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_WORKSTATION_ID[]", HTTP_SYNC_READER("REC_SHIFT_WORKSTATION_ID"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_WORKSTATION_NAME[]", HTTP_SYNC_READER("REC_SHIFT_WORKSTATION_NAME"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_WORKSTATION_SERIAL[]", HTTP_SYNC_READER("REC_SHIFT_WORKSTATION_SERIAL"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_WORKSTATION_PERMIT[]", HTTP_SYNC_READER("REC_SHIFT_WORKSTATION_PERMIT"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_WORKSTATION_MIN[]", HTTP_SYNC_READER("REC_SHIFT_WORKSTATION_MIN"))
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_WORKSTATION_DATE_ISSUE[]", HTTP_SYNC_READER("REC_SHIFT_WORKSTATION_DATE_ISSUE"))

                                        ' Status is also sent as the fixed value 2 with the flag
                                        ' set, not read from the row.
                                        Endpoint = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(Endpoint, "PARAM_REC_SHIFT_STATUS[]", 2, True)

                                        ' This is overwritten on every qualifying row. For rows
                                        ' dated A then B, LastModified ends as B whether or not B
                                        ' is the later date.
                                        LastModified = HTTP_SYNC_READER("LAST_MODIFIED_DATE")
                                        ' Counted after all of the row's parameters are added, so
                                        ' a failure part-way through a row leaves that row out of
                                        ' the count.
                                        RecordCount += 1
                                    End If
                                Loop
                            End Using
                        End If
                    End Sub

                    Public Sub NotifyShiftSynchronized()
                        ' The date is only meaningful after BuildRequestParameters has found at
                        ' least one qualifying row; otherwise the default Date is passed.
                        NETCUS.Sql._SYNC._SHIFT.CUS_SYNCHRONIZED(LastModified, Nothing, Nothing)
                    End Sub
                End Class
            End Class
        End Class
        Partial Public Class _ETRANS
        End Class
    End Class
End Class
