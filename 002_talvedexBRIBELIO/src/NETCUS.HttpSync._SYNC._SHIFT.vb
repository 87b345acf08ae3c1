' Sends shift data to the shift sync endpoint and keeps the request building, the marking of
' synced shifts and the retry logic in a ShiftRunState object instead of local lambdas.
' BuildRequestParameters runs before the send, whose parameter argument is STATE.Endpoint. The
' reply goes through CUS_SYNC_RESULT with the state's marking and retry methods.
Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class _SYNC
#Region "SYNCHRONIZE_CUSTOMER_SHIFT"
            Partial Public Class _SHIFT
                Public Shared Async Sub CUS_SYNCHRONIZER(ByVal CALLBACK_HANDLER As Action(Of Exception) _
                                              , ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime) _
                                              , ByVal PARENT_FORM As Form _
                                              , ByVal RETRY_COUNT As Integer)
                    ' Endpoint2, set to "Shift", serves as the label passed to progress reports.
                    Dim STATE As New ShiftRunState With {.CallbackHandler = CALLBACK_HANDLER, .OnComplete = PROGRESS_HANDLER,
                                                         .OwnerForm = PARENT_FORM, .Endpoint2 = "Shift", .AttemptCount = RETRY_COUNT}
                    Try
                        STATE.BuildRequestParameters()
                        NETLIB.NETCLASS.NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(NETLIB.NETCLASS.NETSET.SERVER_URL & "/Category/shift/sync", "", STATE.Endpoint,
                            Sub(HTTP_RESPONSE As String, HTTP_ERR As Exception, HTTP_MAP_ARRAY As NETLIB.NETCLASS.Toolkit._ARRAY.MAPPED_ARRAY)
                                ' Only an answer with IS_SUCCESS TRUE marks the shifts; anything else
                                ' leaves them pending and retries.
                                CUS_SYNC_RESULT(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, AddressOf STATE.NotifyShiftSynchronized, CALLBACK_HANDLER, PROGRESS_HANDLER, STATE.Endpoint2, AddressOf STATE.RetryFailedSync)
                            End Sub, PARENT_FORM, 20000)
                    Catch ex As Exception
                        ' Unlike the sales sync, a failure here is logged, reported through
                        ' PROGRESS_HANDLER and retried rather than shown in a message box.
                        NETLIB.NETCLASS.Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER(STATE.Endpoint2, ex.Message, Now)
                        STATE.RetryFailedSync()
                    End Try
                End Sub

            End Class
#End Region
        End Class
    End Class
End Class
