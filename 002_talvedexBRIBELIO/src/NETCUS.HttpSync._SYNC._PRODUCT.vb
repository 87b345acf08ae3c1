' Uploads product sales rows and sales-return rows to the server and marks the rows as
' synchronized in the local database once the upload is done. Each upload keeps its callbacks,
' endpoint label, retry count and loaded DataSet on a state object. A Build method reads the
' pending rows and appends one group of array-style parameters per row to ParamString.
' HandleResponse passes the server's answer to the shared result check, and the completion handler
' or SyncProductRecords walks the same DataSet again to mark the rows. On failure, RetryOnFailure
' hands Resynchronize to the shared retry check, and the Build method must run first because it
' loads the DataSet that the later steps read.
Imports NETLIB.NETCLASS.NETRC
Imports NETLIB.NETCLASS.Toolkit

Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class _SYNC
            Partial Public Class _PRODUCT

                ''' <summary>
                ''' Carries one product upload from parameter building through the server answer to
                ''' row marking. RecordCount is raised by both BuildProductParams and
                ''' SyncProductRecords, so after both have run it holds the sum of the two passes.
                ''' </summary>
                Friend Class ProductSyncState
                    Public RecordCount As Integer
                    Public ErrorCallback As Action(Of Exception)
                    Public ParamString As String
                    Public ParentForm As Windows.Forms.Form
                    Public ProgressCallback As Action(Of String, String, Date)
                    Public Endpoint As String
                    Public Records As DataSet
                    Public CompletionHandler As Action
                    ''' <summary>
                    ''' Passed to the shared retry check and replaced by what that check returns,
                    ''' then carried into the next Resynchronize call.
                    ''' </summary>
                    Public RetryCount As Integer

                    Public Sub RetryOnFailure()
                        ' The shared retry check gets Resynchronize as the routine it can run
                        ' again. Its return value goes through CInt and becomes the count that the
                        ' next attempt starts from.
                        Me.RetryCount = CInt(HttpSync._SYNC.CUS_FAILURE_AND_RETRY(Me.Endpoint, Me.RetryCount, Me.ParentForm, AddressOf Resynchronize, Me.ProgressCallback))
                    End Sub

                    Public Sub Resynchronize()
                        ' Starts the product upload again with this state's error and progress
                        ' callbacks, form and current retry count.
                        Call HttpSync._SYNC._PRODUCT.CUS_SYNCHRONIZER(Me.ErrorCallback, Me.ProgressCallback, Me.ParentForm, Me.RetryCount)
                    End Sub

                    Public Sub BuildProductParams()
                        Me.Records = Sql._SYNC._PRODUCT.CUS_SYNCHRONIZER(Nothing, Nothing)
                        ' On an empty result, ParamString is left as it was and RecordCount does
                        ' not change.
                        If Not _DATASET.REF_EMPTY(Me.Records) Then
                            Using CR As DataTableReader = Me.Records.CreateDataReader
                                While CR.Read
                                    ' Each row's id is logged before the check, so rows that are
                                    ' skipped still appear in the log.
                                    Call Logger.VAR_COMMENTS("CAT_PRODUCT_ID", CR.Item("CAT_PRODUCT_ID"))
                                    ' Only rows with an id above zero are sent, and the comparison
                                    ' is made on the untyped column value. RecordCount still rises
                                    ' for every row read, so rows with ids 5 and 0 add one group
                                    ' of nine parameters and raise RecordCount by 2.
                                    If CR.Item("CAT_PRODUCT_ID") > 0 Then

                                        ' For Nullable Synchronize
                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_ID[]", -1, True)

                                        ' Every sent row appends each name ending in [] exactly
                                        ' once, so the nth value under every name belongs to the
                                        ' nth sent row.
                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_DESCRIPTION[]", CR.Item("CAT_PRODUCT_NAME"))

                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_DATE[]", CR.Item("REC_PRODUCT_SALES_DATE"))

                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_INVENTORY[]", CR.Item("REC_PRODUCT_INVENTORY"))

                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_SALES[]", CR.Item("REC_PRODUCT_SALES"))

                                        ' The return amount and the status below are fixed
                                        ' literals (0 and 2) rather than column values, like the
                                        ' -1 id above.
                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_RETURN[]", 0, True)

                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_CREDIT[]", CR.Item("REC_PRODUCT_CREDIT"))

                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_SUPPLIER[]", CR.Item("REC_PRODUCT_SUPPLIER"))

                                        Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_PRODUCT_STATUS[]", 2, True)

                                    End If
                                    Me.RecordCount += 1
                                End While
                            End Using
                        End If
                    End Sub

                    Public Async Sub HandleResponse(ByVal HTTP_RESPONSE As String, ByVal HTTP_ERR As Exception, ByVal HTTP_MAP_ARRAY As _ARRAY.MAPPED_ARRAY)
                        ' Only an answer with IS_SUCCESS TRUE marks the rows. A transport error or
                        ' any other answer goes through the failure-and-retry check.
                        HttpSync._SYNC.CUS_SYNC_RESULT(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, Me.CompletionHandler, Me.ErrorCallback, Me.ProgressCallback, Me.Endpoint, AddressOf Me.RetryOnFailure)
                    End Sub

                    Public Sub SyncProductRecords()
                        ' Marks every row of Records as synchronized by its id, sales date and two
                        ' last-modified dates, and it has no id check of the kind
                        ' BuildProductParams applies. Records must already be loaded, because a
                        ' Nothing Records fails at CreateDataReader.
                        Using CR As DataTableReader = Me.Records.CreateDataReader
                            While CR.Read

                                Sql._SYNC._PRODUCT.CUS_SYNCHRONIZED(CR.Item("CAT_PRODUCT_ID"),
                                CR.Item("REC_PRODUCT_SALES_DATE"),
                                CR.Item("LAST_MODIFIED_DATE_INVENTORY"),
                                CR.Item("LAST_MODIFIED_DATE_SALES"),
                                Nothing,
                                Nothing)

                                ' This is the same counter that BuildProductParams raised, so the
                                ' count adds up across both passes.
                                Me.RecordCount += 1
                            End While
                        End Using
                    End Sub

                End Class

            End Class

            Partial Public Class _RETURN

                ''' <summary>
                ''' Plays the same role as ProductSyncState for sales returns, with the rows held in
                ''' Dataset and the per-row tally kept in ProcessedCount.
                ''' </summary>
                Friend Class PushState
                    Public ProcessedCount As Integer
                    Public ErrorCallback As Action(Of Exception)
                    Public ParamString As String
                    Public ParentForm As Windows.Forms.Form
                    Public ProgressCallback As Action(Of String, String, Date)
                    Public Endpoint As String
                    Public Dataset As DataSet
                    Public CompletionHandler As Action
                    Public RetryCount As Integer

                    Public Sub RetryOnFailure()
                        Me.RetryCount = CInt(HttpSync._SYNC.CUS_FAILURE_AND_RETRY(Me.Endpoint, Me.RetryCount, Me.ParentForm, AddressOf Resynchronize, Me.ProgressCallback))
                    End Sub

                    Public Sub Resynchronize()
                        Call HttpSync._SYNC._RETURN.CUS_SYNCHRONIZER(Me.ErrorCallback, Me.ProgressCallback, Me.ParentForm, Me.RetryCount)
                    End Sub

                    Public Sub BuildReturnParams()
                        Me.Dataset = Sql._SYNC._RETURN.CUS_SYNCHRONIZER(Nothing, Nothing)

                        ' An empty result leaves ParamString as it was, which is Nothing on a
                        ' fresh state from CUS_SYNCHRONIZER, and the caller still sends the
                        ' request.
                        If Not _DATASET.REF_EMPTY(Me.Dataset) Then
                            Using CR As DataTableReader = Me.Dataset.CreateDataReader
                                ' Unlike the product build, every row read is sent with no id
                                ' check, and ProcessedCount rises once per row.
                                While CR.Read
                                    ' For Nullable Synchronize
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_ID[]", -1, True)

                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_COUNT[]", CR.Item("REC_TRANS_COUNT"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_TOTAL[]", CR.Item("REC_TRANS_TOTAL"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_DISCOUNT[]", CR.Item("REC_TRANS_DISCOUNT"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_SALE_TAX[]", CR.Item("REC_TRANS_SALE_TAX"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_TAX_EXEMPT[]", CR.Item("REC_TRANS_TAX_EXEMPT"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_NON_VAT[]", CR.Item("REC_TRANS_NON_VAT"))
                                    ' The zero-rated amount is always sent as a literal 0 and is
                                    ' never read from the row.
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_ZERO_RATED[]", 0, True)
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_DATE[]", CR.Item("REC_TRANS_DATE"))

                                    ' The workstation fields are copied from the same row, so each
                                    ' sent row carries its own workstation details.
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_WORKSTATION_ID[]", CR.Item("REC_WORKSTATION_ID"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_WORKSTATION_NAME[]", CR.Item("REC_WORKSTATION_NAME"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_WORKSTATION_SERIAL[]", CR.Item("REC_WORKSTATION_SERIAL"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_WORKSTATION_PERMIT[]", CR.Item("REC_WORKSTATION_PERMIT"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_WORKSTATION_MIN[]", CR.Item("REC_WORKSTATION_MIN"))
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_WORKSTATION_DATE_ISSUE[]", CR.Item("REC_WORKSTATION_DATE_ISSUE"))

                                    ' Status is sent as the literal 2 for every row, as in the
                                    ' product upload.
                                    Me.ParamString = HttpParams.REF_ADD_PARAMETER(Me.ParamString, "PARAM_REC_RETURN_STATUS[]", 2, True)

                                    Me.ProcessedCount += 1
                                End While
                            End Using
                        End If

                    End Sub

                    Public Async Sub HandleResponse(ByVal HTTP_RESPONSE As String, ByVal HTTP_ERR As Exception, ByVal HTTP_MAP_ARRAY As _ARRAY.MAPPED_ARRAY)
                        ' Only an answer with IS_SUCCESS TRUE marks the rows. A transport error or
                        ' any other answer goes through the failure-and-retry check.
                        HttpSync._SYNC.CUS_SYNC_RESULT(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, Me.CompletionHandler, Me.ErrorCallback, Me.ProgressCallback, Me.Endpoint, AddressOf Me.RetryOnFailure)
                    End Sub

                End Class

                ''' <summary>
                ''' Runs one sales-return upload: it creates a PushState labelled "Sales Return",
                ''' attaches the completion handler, then builds and sends the parameters. Because
                ''' the Sub has no Await, it runs synchronously to its end on the caller's thread.
                ''' </summary>
                Public Shared Async Sub CUS_SYNCHRONIZER(ByVal CALLBACK_HANDLER As Action(Of Exception), ByVal PROGRESS_HANDLER As Action(Of String, String, Date), ByVal PARENT_FORM As Windows.Forms.Form, ByVal RETRY_COUNT As Integer)
                    Dim STATE As New PushState With {.ErrorCallback = CALLBACK_HANDLER, .ProgressCallback = PROGRESS_HANDLER,
                                                     .ParentForm = PARENT_FORM, .Endpoint = "Sales Return", .RetryCount = RETRY_COUNT}
                    ' Each row that was read is marked synchronized by its own dates, as the sales
                    ' upload does.
                    STATE.CompletionHandler = Sub()
                                                  ' The lambda reads STATE.Dataset when it runs rather
                                                  ' than when it is created, so it sees the rows that
                                                  ' BuildReturnParams loaded. Rows are marked by their
                                                  ' transaction date and last update, not by an id.
                                                  Using CR As DataTableReader = STATE.Dataset.CreateDataReader
                                                      While CR.Read
                                                          Sql._SYNC._RETURN.CUS_SYNCHRONIZED(CR.Item("REC_TRANS_DATE"), CR.Item("REC_TRANS_LAST_UPDATE"), Nothing, Nothing)
                                                      End While
                                                  End Using
                                              End Sub
                    ' The Try covers building the parameters and the CUS_SEND_REQUEST call itself.
                    ' An exception there is logged at LOW level and reported through
                    ' PROGRESS_HANDLER with the endpoint label and the current time. It then goes
                    ' through the same retry path as a failed answer.
                    Try
                        STATE.BuildReturnParams()
                        ' Posts ParamString to the return sync path under the configured server
                        ' URL, with HandleResponse as the callback that receives the answer, the
                        ' error and the mapped array.
                        NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(NETSET.SERVER_URL & "/Category/return/sync", "", STATE.ParamString, AddressOf STATE.HandleResponse, PARENT_FORM, 20000)
                    Catch ex As Exception
                        Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER(STATE.Endpoint, ex.Message, Now)
                        STATE.RetryOnFailure()
                    End Try
                End Sub
            End Class
        End Class
    End Class
End Class
