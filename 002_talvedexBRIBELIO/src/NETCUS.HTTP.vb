' Pulls user, user-rights and user-role records from the server one page of 250 at a time and
' writes each page into the local SQL Server database. Each CUS_IMPORT builds a parameter string
' of filters, ordering, paging and decrypted account credentials, then hands it to
' NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST together with a callback. That callback saves the response
' through the matching NETCUS.Sql.Import CUS_SAVE inside one transaction. CALLBACK_HANDLER is the
' caller's signal channel: it receives Nothing once a response map arrives, and later an Exception
' whose message is "CALL-IT-AGAIN!" after a page was committed. Failures outside the inner save
' block go through FAILED_ACTION, which gives CUS_FAILURE_AND_RETRY a delegate that calls
' CUS_IMPORT again with the same handlers, form, page and retry count.
Imports System.Data.SqlClient
Imports NETLIB.NETCLASS

Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class Import
            ''' <summary>
            ''' Imports user records. No state is kept between calls: PAGE_INDEX and RETRY_COUNT
            ''' arrive as parameters on every call, and the retry delegate carries both forward.
            ''' </summary>
            Public Class _BASE_USER
                ''' <summary>
                ''' Starts one page request and returns without waiting for the answer; all handling
                ''' of the result happens later, in the callback given to CUS_SEND_REQUEST.
                ''' PAGE_INDEX counts pages from zero, because it is multiplied by 250 to form
                ''' PARAM_SKIP.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(
                                    ByVal CALLBACK_HANDLER As Action(Of Exception),
                                    ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime), ByVal PARENT_FORM As Form, ByVal PAGE_INDEX As Long, ByVal RETRY_COUNT As Integer
                               )
                    Dim REQUEST_URL As String = NETSET.SERVER_URL & "/Record/user/get"
                    Dim REQUEST_PARAM As Long() = New Long() {}
                    Dim NONCE_URL As String = NETSET.SERVER_URL & "/System/nonce/get"
                    ' PROCESS_NAME is the first argument to every PROGRESS_HANDLER call and to
                    ' CUS_FAILURE_AND_RETRY, so progress and retry messages can be told apart per
                    ' import.
                    Dim PROCESS_NAME As String = "User"
                    Dim MAP_ARRAY As String() = Nothing
                    Dim PARAM_BUILDER As String = ""
                    Dim TOTAL_RECORD As Integer = 0
                    ' LIMIT_RECORD feeds both PARAM_LIMIT and the PARAM_SKIP product, so the page
                    ' size and the page offsets always move together.
                    Dim LIMIT_RECORD As Integer = 250
                    ' The inner lambda captures the variables PAGE_INDEX and RETRY_COUNT
                    ' themselves, not copies, so a re-invocation reads their values at the moment
                    ' it runs. CUS_FAILURE_AND_RETRY's result, converted with CInt, replaces
                    ' RETRY_COUNT, which is how the count reaches the next attempt.
                    Dim FAILED_ACTION As Action = Sub()
                                                      RETRY_COUNT = CInt(CUS_FAILURE_AND_RETRY(PROCESS_NAME, RETRY_COUNT, PARENT_FORM, Sub()
                                                                                                                                           CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT)
                                                                                                                                       End Sub, PROGRESS_HANDLER))
                                                  End Sub
                    Try
                        ' Every column filter gets the same fixed value on every call, so
                        ' PARAM_SKIP is the only parameter that changes from page to page.
                        ' REF_ADD_PARAMETER returns the extended string, which has to be assigned
                        ' back each time.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_ID", CStr(-9223372036854700000L), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_NUMBER_FROM", CStr(-2147483647), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_NUMBER_TO", CStr(-2147483647), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_DESCRIPTION", "#RAISE_FLAG:NULL;", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_IS_ADMIN", CStr(0), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_USERNAME", "#RAISE_FLAG:NULL;", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_PASSWORD", "#RAISE_FLAG:NULL;", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_PIN", "#RAISE_FLAG:NULL;", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_REC_UROLE_ID", CStr(-9223372036854700000L), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_IS_ACTIVE", CStr(0), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_USER_STATUS", CStr(0), True)
                        ' Skip/limit paging returns each record once only if every request sees
                        ' the rows in the same order, which this fixed ascending REC_USER_ID order
                        ' supplies.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ORDER_FIELD", "REC_USER_ID", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ORDER_TYPE", "ASC", True)
                        ' PAGE_INDEX 0 gives skip 0. PAGE_INDEX 3 gives skip 750 with limit 250,
                        ' so that page holds the 751st to 1000th users by REC_USER_ID. The product
                        ' is a Long because PAGE_INDEX is a Long.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_SKIP", CStr(LIMIT_RECORD * PAGE_INDEX), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_LIMIT", CStr(LIMIT_RECORD), True)
                        ' The account username and password are read from the app config and
                        ' decrypted with REF_AES_DECRYPT on every call, then sent along with each
                        ' page request.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ACCOUNT_USERNAME", NETRC.RecordCrypto.REF_AES_DECRYPT(NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ACCOUNT_PASSWORD", NETRC.RecordCrypto.REF_AES_DECRYPT(NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        ' Reported only after every parameter was built; an exception above skips
                        ' this line and goes straight to the outer Catch.
                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, "Downloading Records", Now)
                        '
                        NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(REQUEST_URL, NONCE_URL, PARAM_BUILDER,
                        Async Sub(ByVal HTTP_RESPONSE As String,
                                  ByVal HTTP_ERR As Exception,
                                  ByVal HTTP_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY) '[EVENTS]
                            ' ACTION_STATE becomes True only after a successful commit, and it
                            ' alone decides whether the continue signal is sent once the Try has
                            ' finished.
                            Dim ACTION_STATE As Boolean = False
                            Try
                                If HTTP_ERR IsNot Nothing Then
                                    ' Rethrowing the transport error sends it to this callback's
                                    ' outer Catch, so it is logged, reported and retried like any
                                    ' other failure.
                                    Throw (HTTP_ERR)
                                Else
                                    ' A response with no error and no map does nothing here:
                                    ' neither CALLBACK_HANDLER call is made and no retry starts.
                                    If HTTP_MAP_ARRAY IsNot Nothing Then
                                        '[PROCESS-LOGIC]
                                        CALLBACK_HANDLER.Invoke(Nothing)
                                        ' CALLBACK_HANDLER has already received Nothing, even when
                                        ' VAR_TOTAL_RECORD is 0. With a zero count no save runs,
                                        ' ACTION_STATE stays False, and the Nothing call is the
                                        ' only signal the caller gets.
                                        If HTTP_MAP_ARRAY.VAR_TOTAL_RECORD > 0 Then
                                            ' The whole raw response text is wrapped as a
                                            ' one-element array; CUS_SAVE parses that string and
                                            ' never sees HTTP_MAP_ARRAY.
                                            MAP_ARRAY = New String() {HTTP_RESPONSE}
                                            ' A fresh connection is opened for each page. The
                                            ' Using blocks dispose the transaction and the
                                            ' connection on every path, including after a
                                            ' Rollback.
                                            Using LOCAL_SQL As New SqlConnection(NETRC.AppConfig._SQL_CONNECTION_STRING)
                                                Await LOCAL_SQL.OpenAsync()
                                                Using MODULE_TRANSACTION As SqlTransaction = LOCAL_SQL.BeginTransaction
                                                    Try
                                                        '
                                                        Await Task.Run(Sub()
                                                                           ' Task.Run moves the blocking save and Commit onto a
                                                                           ' pool thread. Await rethrows anything they raise
                                                                           ' into the Catch below, which rolls the page back.
                                                                           NETCUS.Sql.Import._BASE_USER.CUS_SAVE(MAP_ARRAY, LOCAL_SQL, MODULE_TRANSACTION)
                                                                           ' PAGE_INDEX is advanced after Commit. A retry
                                                                           ' built from FAILED_ACTION after this point would
                                                                           ' therefore ask for the following page.
                                                                           MODULE_TRANSACTION.Commit()
                                                                           ' PAGE_INDEX is a ByVal parameter captured by the
                                                                           ' lambdas, so this increment is seen only by
                                                                           ' FAILED_ACTION's delegate from this call; the
                                                                           ' caller's own page value stays unchanged.
                                                                           PAGE_INDEX += 1
                                                                       End Sub)
                                                        '
                                                        ACTION_STATE = True
                                                        ' Reached only after CUS_SAVE, Commit and the
                                                        ' increment have all completed.
                                                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, "Record saved.", Now)
                                                    Catch ex As Exception
                                                        ' When CUS_SAVE throws, this undoes its writes. If
                                                        ' Rollback itself throws, the exception leaves this
                                                        ' Catch and reaches the outer one, which logs it and
                                                        ' runs FAILED_ACTION.
                                                        MODULE_TRANSACTION.Rollback()
                                                        '
                                                        Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                                                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                                                        ' A save failure is logged and reported but does not
                                                        ' call FAILED_ACTION, so this path starts no retry
                                                        ' and sends no continue signal.
                                                        ACTION_STATE = False
                                                    End Try
                                                End Using
                                            End Using
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' Handles transport errors, failures in OpenAsync or
                                ' BeginTransaction, and anything thrown by the first
                                ' CALLBACK_HANDLER call; each of these starts the retry path.
                                Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                                PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                                FAILED_ACTION.Invoke()
                            End Try
                            If ACTION_STATE Then
                                ' The continue signal is an Exception object that is passed, not
                                ' thrown. Its "CALL-IT-AGAIN!" message is what separates it from
                                ' the earlier Nothing call.
                                CALLBACK_HANDLER.Invoke(New Exception("CALL-IT-AGAIN!"))
                            End If
                        End Sub, PARENT_FORM, 20000)
                    Catch ex As Exception
                        ' Catches failures while building parameters, decrypting credentials or
                        ' starting CUS_SEND_REQUEST. Errors raised later inside the callback are
                        ' handled by the callback's own Catch.
                        Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                        FAILED_ACTION.Invoke()
                    End Try
                End Sub
            End Class
            ''' <summary>
            ''' Runs the same paging, saving and signalling flow as _BASE_USER against
            ''' /Record/userrights/get, filtering on role, module and permission columns and saving
            ''' through NETCUS.Sql.Import._BASE_USER_RIGHTS.
            ''' </summary>
            Public Class _BASE_USER_RIGHTS
                ''' <summary>
                ''' Each call handles one page of 250 user-rights records and returns before the
                ''' response arrives.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(
                                    ByVal CALLBACK_HANDLER As Action(Of Exception),
                                    ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime), ByVal PARENT_FORM As Form, ByVal PAGE_INDEX As Long, ByVal RETRY_COUNT As Integer
                               )
                    Dim REQUEST_URL As String = NETSET.SERVER_URL & "/Record/userrights/get"
                    Dim REQUEST_PARAM As Long() = New Long() {}
                    Dim NONCE_URL As String = NETSET.SERVER_URL & "/System/nonce/get"
                    Dim PROCESS_NAME As String = "User Rights"
                    Dim MAP_ARRAY As String() = Nothing
                    Dim PARAM_BUILDER As String = ""
                    Dim TOTAL_RECORD As Integer = 0
                    Dim LIMIT_RECORD As Integer = 250
                    ' As in _BASE_USER, the delegate reads PAGE_INDEX when it runs, so a retry
                    ' made after a committed page asks for the next page.
                    Dim FAILED_ACTION As Action = Sub()
                                                      RETRY_COUNT = CInt(CUS_FAILURE_AND_RETRY(PROCESS_NAME, RETRY_COUNT, PARENT_FORM, Sub()
                                                                                                                                           CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT)
                                                                                                                                       End Sub, PROGRESS_HANDLER))
                                                  End Sub
                    Try
                        ' These filters are identical on every call; only PARAM_SKIP differs
                        ' between pages.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_URIGHTS_ID", CStr(-9223372036854700000L), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_URIGHTS_REC_UROLE_ID", CStr(-9223372036854700000L), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_URIGHTS_CAT_MODULE_ID", CStr(-9223372036854700000L), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_URIGHTS_ALLOW_EDIT", CStr(0), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_URIGHTS_ALLOW_VIEW", CStr(0), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_URIGHTS_STATUS", CStr(0), True)
                        ' A fixed ascending REC_URIGHTS_ID order keeps skip/limit pages from
                        ' overlapping or leaving gaps between requests.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ORDER_FIELD", "REC_URIGHTS_ID", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ORDER_TYPE", "ASC", True)
                        ' PAGE_INDEX 1 gives skip 250 and limit 250, covering the 251st to 500th
                        ' rows.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_SKIP", CStr(LIMIT_RECORD * PAGE_INDEX), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_LIMIT", CStr(LIMIT_RECORD), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ACCOUNT_USERNAME", NETRC.RecordCrypto.REF_AES_DECRYPT(NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ACCOUNT_PASSWORD", NETRC.RecordCrypto.REF_AES_DECRYPT(NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, "Downloading Records", Now)
                        '
                        NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(REQUEST_URL, NONCE_URL, PARAM_BUILDER,
                        Async Sub(ByVal HTTP_RESPONSE As String,
                                  ByVal HTTP_ERR As Exception,
                                  ByVal HTTP_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY) '[EVENTS]
                            Dim ACTION_STATE As Boolean = False
                            Try
                                If HTTP_ERR IsNot Nothing Then
                                    Throw (HTTP_ERR)
                                Else
                                    ' With no error and no map, nothing further happens: no signal
                                    ' and no retry.
                                    If HTTP_MAP_ARRAY IsNot Nothing Then
                                        '[PROCESS-LOGIC]
                                        CALLBACK_HANDLER.Invoke(Nothing)
                                        ' A zero VAR_TOTAL_RECORD leaves only the earlier Nothing
                                        ' call and saves nothing.
                                        If HTTP_MAP_ARRAY.VAR_TOTAL_RECORD > 0 Then
                                            ' CUS_SAVE receives the raw response text wrapped as a
                                            ' single array element.
                                            MAP_ARRAY = New String() {HTTP_RESPONSE}
                                            Using LOCAL_SQL As New SqlConnection(NETRC.AppConfig._SQL_CONNECTION_STRING)
                                                Await LOCAL_SQL.OpenAsync()
                                                Using MODULE_TRANSACTION As SqlTransaction = LOCAL_SQL.BeginTransaction
                                                    Try
                                                        '
                                                        Await Task.Run(Sub()
                                                                           ' The save and the commit share one transaction, so
                                                                           ' a page is all or nothing. PAGE_INDEX is advanced
                                                                           ' after Commit.
                                                                           NETCUS.Sql.Import._BASE_USER_RIGHTS.CUS_SAVE(MAP_ARRAY, LOCAL_SQL, MODULE_TRANSACTION)
                                                                           ' Commit runs only after CUS_SAVE returns; an
                                                                           ' exception from either one lands in the Catch
                                                                           ' below.
                                                                           MODULE_TRANSACTION.Commit()
                                                                           PAGE_INDEX += 1
                                                                       End Sub)
                                                        '
                                                        ACTION_STATE = True
                                                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, "Record saved.", Now)
                                                    Catch ex As Exception
                                                        ' Undoes this page's writes. An exception from
                                                        ' Rollback itself escapes to the outer Catch and
                                                        ' triggers a retry.
                                                        MODULE_TRANSACTION.Rollback()
                                                        '
                                                        Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                                                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                                                        ' A save failure here neither retries nor sends the
                                                        ' continue signal.
                                                        ACTION_STATE = False
                                                    End Try
                                                End Using
                                            End Using
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' Transport, connection and first-callback errors all reach this
                                ' point and go to FAILED_ACTION.
                                Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                                PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                                FAILED_ACTION.Invoke()
                            End Try
                            If ACTION_STATE Then
                                ' Sent only after a committed page, telling the caller through
                                ' CALLBACK_HANDLER to request the following page.
                                CALLBACK_HANDLER.Invoke(New Exception("CALL-IT-AGAIN!"))
                            End If
                        End Sub, PARENT_FORM, 20000)
                    Catch ex As Exception
                        ' Covers parameter building and the start of CUS_SEND_REQUEST; the
                        ' callback's errors never reach this Catch.
                        Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                        FAILED_ACTION.Invoke()
                    End Try
                End Sub
            End Class
            ''' <summary>
            ''' Runs the same flow for user roles against /Record/userrole/get, saving through
            ''' NETCUS.Sql.Import._BASE_USER_ROLE.
            ''' </summary>
            Public Class _BASE_USER_ROLE
                Public Shared Sub CUS_IMPORT(
                                    ByVal CALLBACK_HANDLER As Action(Of Exception),
                                    ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime), ByVal PARENT_FORM As Form, ByVal PAGE_INDEX As Long, ByVal RETRY_COUNT As Integer
                               )
                    ' Only the endpoint path differs from the other two imports; the nonce URL and
                    ' the server base are shared.
                    Dim REQUEST_URL As String = NETSET.SERVER_URL & "/Record/userrole/get"
                    Dim REQUEST_PARAM As Long() = New Long() {}
                    Dim NONCE_URL As String = NETSET.SERVER_URL & "/System/nonce/get"
                    Dim PROCESS_NAME As String = "User Role"
                    Dim MAP_ARRAY As String() = Nothing
                    Dim PARAM_BUILDER As String = ""
                    Dim TOTAL_RECORD As Integer = 0
                    Dim LIMIT_RECORD As Integer = 250
                    ' The retry delegate re-enters this same method with the live values of
                    ' PAGE_INDEX and RETRY_COUNT.
                    Dim FAILED_ACTION As Action = Sub()
                                                      RETRY_COUNT = CInt(CUS_FAILURE_AND_RETRY(PROCESS_NAME, RETRY_COUNT, PARENT_FORM, Sub()
                                                                                                                                           CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT)
                                                                                                                                       End Sub, PROGRESS_HANDLER))
                                                  End Sub
                    Try
                        ' Roles carry only three column filters, each with a fixed value that is
                        ' the same for every page.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_UROLE_ID", CStr(-9223372036854700000L), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_UROLE_DESCRIPTION", "#RAISE_FLAG:NULL;", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_REC_UROLE_STATUS", CStr(0), True)
                        ' Ordering by REC_UROLE_ID ascending keeps the pages consistent from one
                        ' request to the next.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ORDER_FIELD", "REC_UROLE_ID", True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ORDER_TYPE", "ASC", True)
                        ' PAGE_INDEX 2 gives skip 500 with limit 250, so this request asks for the
                        ' 501st to 750th roles.
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_SKIP", CStr(LIMIT_RECORD * PAGE_INDEX), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_LIMIT", CStr(LIMIT_RECORD), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ACCOUNT_USERNAME", NETRC.RecordCrypto.REF_AES_DECRYPT(NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        PARAM_BUILDER = NETRC.HttpParams.REF_ADD_PARAMETER(PARAM_BUILDER, "PARAM_ACCOUNT_PASSWORD", NETRC.RecordCrypto.REF_AES_DECRYPT(NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, "Downloading Records", Now)
                        '
                        NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(REQUEST_URL, NONCE_URL, PARAM_BUILDER,
                        Async Sub(ByVal HTTP_RESPONSE As String,
                                  ByVal HTTP_ERR As Exception,
                                  ByVal HTTP_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY) '[EVENTS]
                            Dim ACTION_STATE As Boolean = False
                            Try
                                If HTTP_ERR IsNot Nothing Then
                                    Throw (HTTP_ERR)
                                Else
                                    ' A null map with no error ends this callback silently.
                                    If HTTP_MAP_ARRAY IsNot Nothing Then
                                        '[PROCESS-LOGIC]
                                        CALLBACK_HANDLER.Invoke(Nothing)
                                        ' CALLBACK_HANDLER already got Nothing; when the count is
                                        ' zero, that call is the only signal sent.
                                        If HTTP_MAP_ARRAY.VAR_TOTAL_RECORD > 0 Then
                                            MAP_ARRAY = New String() {HTTP_RESPONSE}
                                            Using LOCAL_SQL As New SqlConnection(NETRC.AppConfig._SQL_CONNECTION_STRING)
                                                Await LOCAL_SQL.OpenAsync()
                                                Using MODULE_TRANSACTION As SqlTransaction = LOCAL_SQL.BeginTransaction
                                                    Try
                                                        '
                                                        Await Task.Run(Sub()
                                                                           ' The save and the commit share one transaction.
                                                                           ' PAGE_INDEX is advanced after Commit.
                                                                           NETCUS.Sql.Import._BASE_USER_ROLE.CUS_SAVE(MAP_ARRAY, LOCAL_SQL, MODULE_TRANSACTION)
                                                                           ' The commit happens on the pool thread, right after
                                                                           ' CUS_SAVE, inside the same awaited Task.
                                                                           MODULE_TRANSACTION.Commit()
                                                                           PAGE_INDEX += 1
                                                                       End Sub)
                                                        '
                                                        ACTION_STATE = True
                                                        ' Reported only once the commit and the page
                                                        ' increment have both succeeded.
                                                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, "Record saved.", Now)
                                                    Catch ex As Exception
                                                        ' Rolls back this page; if Rollback throws, the
                                                        ' outer Catch runs FAILED_ACTION instead.
                                                        MODULE_TRANSACTION.Rollback()
                                                        '
                                                        Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                                                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                                                        ' Keeps the continue signal off after a failed save;
                                                        ' no retry is started from this Catch.
                                                        ACTION_STATE = False
                                                    End Try
                                                End Using
                                            End Using
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' Transport errors rethrown above, connection failures and
                                ' first-callback errors end up here and trigger the retry path.
                                Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                                PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                                FAILED_ACTION.Invoke()
                            End Try
                            If ACTION_STATE Then
                                ' The second CALLBACK_HANDLER call, made only after a committed
                                ' page.
                                CALLBACK_HANDLER.Invoke(New Exception("CALL-IT-AGAIN!"))
                            End If
                        End Sub, PARENT_FORM, 20000)
                    Catch ex As Exception
                        ' Handles errors thrown before or while starting the request, then hands
                        ' control to FAILED_ACTION.
                        Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER.Invoke(PROCESS_NAME, ex.Message, Now)
                        FAILED_ACTION.Invoke()
                    End Try
                End Sub
            End Class
            Partial Public Class _BASE_VENDOR
            End Class
        End Class
    End Class
End Class
