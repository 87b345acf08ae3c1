' Sends one queued transaction from the local database to the server, stores the server's reply,
' and imports category and pricing-scheme rows sent as JSON. CUS_TRANSACTION_SAVE reads the linker
' row that RECORD_LINKER_GET returns for this machine and posts it with the configured account. It
' passes each outcome (HTTP error, server error, malformed reply or success) to
' CUS_TRANSACTION_RESULT. That method writes the outcome through RECORD_LINKER_RESULT and then
' ends the whole process, so a run handles at most one record. The import savers split the JSON
' into parallel column arrays and call one stored procedure per row, optionally on the caller's
' connection and transaction.
Imports System.Data.SqlClient
Imports NETLIB.NETCLASS
Imports NETLIB.NETCLASS.Toolkit.VariableChecks
Imports NETLIB.NETCLASS.Toolkit.Logger
Imports NETLIB.NETCLASS.Toolkit.StringHelper
Imports NETLIB.NETCLASS.Toolkit._ERROR
Imports NETLIB.NETCLASS.Toolkit._ARRAY
Imports NETLIB.NETCLASS.NETRC.RecordCrypto
Imports NETLIB.NETCLASS.NETRC.AppConfig
Imports NETLIB.NETCLASS.NETRC.HttpParams
Imports NETLIB.NETCLASS.NETRC._JSON
Imports NETLIB.NETCLASS.NETRC.SqlHelpers
Imports NETLIB.NETCLASS.NETRC.SqlHelpers._COMMAND
Imports NETLIB.NETCLASS.NETRC.SqlHelpers._PARAM
Imports NETLIB.NETCLASS.NETRC._DATASET._READER
Imports NETLIB.NETCLASS.NETCC._HTTP_BRIDGE

Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class _ETRANS
            ''' <summary>
            ''' Runs one sync cycle. PARENT_FORM is used only as an argument to CUS_SEND_REQUEST.
            ''' Every path ends the application: either through End here, or through
            ''' CUS_TRANSACTION_RESULT, which always calls End.
            ''' </summary>
            Public Shared Sub CUS_TRANSACTION_SAVE(PARENT_FORM As Form)
                ' LinkerId stays 0 if an exception is raised before the fetch.
                ' CUS_TRANSACTION_RESULT treats an id of 0 or less as "no queue": it shows the
                ' message and writes nothing to the database.
                Dim LinkerId As Long = 0
                Dim REC_LINKER_JSON_REQ As String = ""
                Dim REC_LINKER_PRICE_PAID As Double = 0
                '
                Dim HTTP_REQ As String = ""
                ' The endpoint is built from NETSET.SERVER_URL, so the target server comes from
                ' that shared setting.
                Dim HTTP_URL As String
                '
                HTTP_URL = NETSET.SERVER_URL + "/Record/transaction/save"
                '
                Try
                    '
                    ' get the 1st pending request
                    '
                    Using SQLCMD = REF_SET_CONNECTION()
                        With SQLCMD.Parameters
                            SQLCMD.CommandType = CommandType.StoredProcedure
                            SQLCMD.CommandText = "RECORD_LINKER_GET"
                            '
                            .REF_ADD("PARAM_REC_LINKER_MACHINE", SqlDbType.NVarChar, Environment.MachineName, , 140)
                            .REF_ADD("PARAM_REC_LINKER_STATUS", SqlDbType.TinyInt, 1)
                            '
                            Using DATASET_GET = REF_EXECUTE_DATA_SET(SQLCMD, Nothing, 0, False, False, True)
                                ' The three columns come from the same dataset. When no row comes
                                ' back, the JSON request ends up blank and the check below stops
                                ' the run.
                                LinkerId = NVALL(REF_FETCH(DATASET_GET, "REC_LINKER_ID"), "")
                                REC_LINKER_JSON_REQ = REF_FETCH(DATASET_GET, "REC_LINKER_JSON_REQ")
                                REC_LINKER_PRICE_PAID = REF_FETCH(DATASET_GET, "REC_LINKER_PRICE_PAID")
                            End Using
                        End With
                    End Using
                    '
                    ' end processing if there is no pending request
                    '
                    If (VAR_IS_BLANK(REC_LINKER_JSON_REQ) = True) Then
                        ' End stops the process at once. Nothing after it runs,
                        ' CUS_TRANSACTION_RESULT is not called, and the queue is left unchanged.
                        MsgBox("No pending Request", MsgBoxStyle.Information)
                        End
                    End If
                    '
                    ' send HTTP request
                    '
                    HTTP_REQ = REF_ADD_PARAMETER(HTTP_REQ, "PARAM_ACCOUNT_USERNAME", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key"))
                    HTTP_REQ = REF_ADD_PARAMETER(HTTP_REQ, "PARAM_ACCOUNT_PASSWORD", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key"))
                    HTTP_REQ = REF_ADD_PARAMETER(HTTP_REQ, "PARAM_REC_TRANSACTION_JSON_REQ", REC_LINKER_JSON_REQ)
                    ' The price is a Double and is passed here without explicit formatting.
                    HTTP_REQ = REF_ADD_PARAMETER(HTTP_REQ, "PARAM_REC_TRANSACTION_PRICE_PAID", REC_LINKER_PRICE_PAID)
                    HTTP_REQ = REF_ADD_PARAMETER(HTTP_REQ, "PARAM_REC_TRANSACTION_VERSION", "V_1_01:YOUR_CLIENT_KEY")
                    ' The callback receives the response text, any transport error and a mapped
                    ' array that is not read here. Every call to CUS_TRANSACTION_RESULT ends the
                    ' process. The If blocks below therefore work as an ordered chain: the first
                    ' case that matches is the one stored, and the final call runs only when no
                    ' earlier case matched.
                    CUS_SEND_REQUEST(HTTP_URL, "", HTTP_REQ, (Sub(HTTP_RESPONSE As String, HTTP_ERR As Exception, HTTP_MAP_ARRAY As MAPPED_ARRAY)
                                                                  Dim TAG_DATA_RES As String = ""
                                                                  Dim CODE_INTERNAL As String = ""
                                                                  Dim CODE_PHOENIX As String = ""
                                                                  Dim CODE_BILLER As String = ""
                                                                  Dim PRICE_TOTAL As Double = 0
                                                                  Dim PRICE_DEBIT As Double = 0
                                                                  Dim WALLET_POINT As Double = 0
                                                                  '
                                                                  If (VAR_ISSET(HTTP_ERR) = True) Then
                                                                      ' A transport error stores only the exception
                                                                      ' message, with an empty JSON response and no codes
                                                                      ' or prices.
                                                                      CUS_TRANSACTION_RESULT(LinkerId, "", HTTP_ERR.Message)
                                                                  End If
                                                                  '
                                                                  ' extract data
                                                                  '
                                                                  TAG_DATA_RES = VAR_TEXT_BETWEEN(HTTP_RESPONSE, "[**::", "::**]")
                                                                  If (VAR_IS_BLANK(TAG_DATA_RES) = False) Then
                                                                      ' The whole tag is removed so that the error and
                                                                      ' shape checks below see only the JSON body, which
                                                                      ' is also what gets stored as the response.
                                                                      HTTP_RESPONSE = Replace(HTTP_RESPONSE, "[**::" + TAG_DATA_RES + "::**]", "")
                                                                      '
                                                                      CODE_INTERNAL = VAR_TEXT_BETWEEN(TAG_DATA_RES, "CODE_INTERNAL:", ";")
                                                                      CODE_PHOENIX = VAR_TEXT_BETWEEN(TAG_DATA_RES, "CODE_PHOENIX:", ";")
                                                                      CODE_BILLER = VAR_TEXT_BETWEEN(TAG_DATA_RES, "CODE_BILLER:", ";")
                                                                      ' VAR_TEXT_BETWEEN returns text, and VB converts it
                                                                      ' implicitly into the Double locals, so "10.50"
                                                                      ' becomes 10.5.
                                                                      PRICE_TOTAL = VAR_TEXT_BETWEEN(TAG_DATA_RES, "PRICE_TOTAL:", ";")
                                                                      PRICE_DEBIT = VAR_TEXT_BETWEEN(TAG_DATA_RES, "PRICE_DEBIT:", ";")
                                                                      WALLET_POINT = VAR_TEXT_BETWEEN(TAG_DATA_RES, "WALLET_POINT:", ";")
                                                                  End If
                                                                  '
                                                                  ' check for system errors
                                                                  '
                                                                  If (Toolkit.StringHelper.VAR_CONTAINS(HTTP_RESPONSE, ",""IS_SUCCESS"":""FALSE"",") = True) Then
                                                                      CUS_TRANSACTION_RESULT(LinkerId, HTTP_RESPONSE, VAR_TEXT_BETWEEN(HTTP_RESPONSE, "{""ERROR_MESSAGE"":""", ""","""), CODE_INTERNAL, CODE_PHOENIX, CODE_BILLER, PRICE_TOTAL, PRICE_DEBIT, WALLET_POINT)
                                                                  End If
                                                                  '
                                                                  ' check for parsing errors
                                                                  '
                                                                  If (Not ((VAR_CONTAINS_LEFT(HTTP_RESPONSE, "{") OrElse VAR_CONTAINS_LEFT(HTTP_RESPONSE, "[**::")) AndAlso VAR_CONTAINS_RIGHT(HTTP_RESPONSE, "}"))) Then
                                                                      CUS_TRANSACTION_RESULT(LinkerId, HTTP_RESPONSE, HTTP_RESPONSE, CODE_INTERNAL, CODE_PHOENIX, CODE_BILLER, PRICE_TOTAL, PRICE_DEBIT, WALLET_POINT)
                                                                  End If
                                                                  '
                                                                  CUS_TRANSACTION_RESULT(LinkerId, HTTP_RESPONSE, "", CODE_INTERNAL, CODE_PHOENIX, CODE_BILLER, PRICE_TOTAL, PRICE_DEBIT, WALLET_POINT)
                                                              End Sub), PARENT_FORM, 350000)
                Catch ex As Exception
                    '
                    CUS_TRANSACTION_RESULT(LinkerId, "", ex.Message)
                    '
                End Try
            End Sub
            ''' <summary>
            ''' Records the outcome of the current linker row and ends the process on every path: no
            ''' queue, after a successful write, or after a logged failure. Callers must not expect
            ''' control to come back.
            ''' </summary>
            Private Shared Sub CUS_TRANSACTION_RESULT(PARAM_REC_LINKER_ID As Long,
                                            PARAM_REC_LINKER_JSON_RES As String,
                                            PARAM_REC_LINKER_SYNC_RES As String,
                                            Optional PARAM_REC_LINKER_CODE_INTERNAL As String = "",
                                            Optional PARAM_REC_LINKER_CODE_PHOENIX As String = "",
                                            Optional PARAM_REC_LINKER_CODE_BILLER As String = "",
                                            Optional PARAM_REC_LINKER_PRICE_TOTAL As Double = 0,
                                            Optional PARAM_REC_LINKER_PRICE_DEBIT As Double = 0,
                                            Optional PARAM_REC_LINKER_WALLET_BALANCE As Double = 0)
                '
                Try
                    '
                    ' safty: stop the object update if there is no queue
                    '
                    If (PARAM_REC_LINKER_ID <= 0) Then
                        ' Without a queue id, a non-empty message is still shown to the user, but
                        ' nothing is saved.
                        If (VAR_IS_BLANK(PARAM_REC_LINKER_SYNC_RES) = False) Then
                            MsgBox(PARAM_REC_LINKER_SYNC_RES, MsgBoxStyle.Exclamation)
                        End If
                        '
                        End
                    End If
                    '
                    Using SQLCMD = REF_SET_CONNECTION()
                        With SQLCMD.Parameters
                            SQLCMD.CommandType = CommandType.StoredProcedure
                            SQLCMD.CommandText = "RECORD_LINKER_RESULT"
                            '
                            .REF_ADD("PARAM_REC_LINKER_ID", SqlDbType.BigInt, PARAM_REC_LINKER_ID)
                            ' The JSON response has no size argument, while the sync result is
                            ' sized to 2000. The sync result can hold the whole raw body from the
                            ' shape check.
                            .REF_ADD("PARAM_REC_LINKER_JSON_RES", SqlDbType.NVarChar, PARAM_REC_LINKER_JSON_RES)
                            .REF_ADD("PARAM_REC_LINKER_SYNC_RES", SqlDbType.NVarChar, PARAM_REC_LINKER_SYNC_RES, , 2000)
                            ' The three code fields are sent with size 400. When the reply had no
                            ' tag, they are empty strings.
                            .REF_ADD("PARAM_REC_LINKER_CODE_INTERNAL", SqlDbType.NVarChar, PARAM_REC_LINKER_CODE_INTERNAL, , 400)
                            .REF_ADD("PARAM_REC_LINKER_CODE_PHOENIX", SqlDbType.NVarChar, PARAM_REC_LINKER_CODE_PHOENIX, , 400)
                            .REF_ADD("PARAM_REC_LINKER_CODE_BILLER", SqlDbType.NVarChar, PARAM_REC_LINKER_CODE_BILLER, , 400)
                            ' The Double amounts are sent as SQL Decimal with the extra arguments
                            ' 18 and 2. When no tag was parsed, each is 0.
                            .REF_ADD("PARAM_REC_LINKER_PRICE_TOTAL", SqlDbType.Decimal, PARAM_REC_LINKER_PRICE_TOTAL, , , 18, 2)
                            .REF_ADD("PARAM_REC_LINKER_PRICE_DEBIT", SqlDbType.Decimal, PARAM_REC_LINKER_PRICE_DEBIT, , , 18, 2)
                            .REF_ADD("PARAM_REC_LINKER_WALLET_BALANCE", SqlDbType.Decimal, PARAM_REC_LINKER_WALLET_BALANCE, , , 18, 2)
                            '
                            REF_EXECUTE_NON_QUERY(SQLCMD, Nothing, 0, False, False, True)
                        End With
                        '
                        ' allways terminate the app after a record is process
                        '
                        End
                    End Using
                    '
                Catch ex As Exception
                    ' report the error and end the run
                    VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                    End
                End Try
            End Sub
        End Class
    End Class
    '
    Partial Public Class Sql

        ''' <summary>
        ''' Compares case-insensitively through UCase, so "asc", "Asc" and "DESC" return True. No
        ''' trimming is done, so " ASC" or an empty string returns False.
        ''' </summary>
        Private Shared Function CUS_SORT_TYPE_IS_VALID(SORT_TYPE As String) As Boolean
            If (UCase(SORT_TYPE) = "ASC" Or
                    UCase(SORT_TYPE) = "DESC") Then
                Return True
            End If
            Return False
        End Function
        '
        Partial Public Class Import
            '
            Public Class _BASE_CATEGORY
                '
                Public Shared Sub CUS_SAVE(JSON_OBJECT As String(),
                              Optional SQL_CONNECTION As SqlConnection = Nothing,
                              Optional SQL_TRANSACTION As SqlTransaction = Nothing)
                    '
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection")))
                    '
                    Try
                        '
                        Dim CAT_PRODCAT_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODCAT_ID")
                        ' The columns are read as parallel arrays from the same JSON. The loop
                        ' length comes from the ID array, so the description and active arrays
                        ' must have at least that many entries for index i.
                        Dim CAT_PRODCAT_DESCRIPTION() As String = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODCAT_DESCRIPTION")
                        Dim CAT_PRODCAT_IS_ACTIVE() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODCAT_IS_ACTIVE")
                        '
                        For i = 0 To CAT_PRODCAT_ID.Length - 1
                            ' A new command is created for each row and bound to the given
                            ' connection and transaction when they are supplied. All rows
                            ' therefore run inside the caller's transaction. An empty ID array
                            ' makes no database calls.
                            Using SQLCMD = REF_SET_CONNECTION(, SQL_CONNECTION, SQL_TRANSACTION)
                                With SQLCMD.Parameters
                                    SQLCMD.CommandType = CommandType.StoredProcedure
                                    SQLCMD.CommandText = "IMP_BASE_Category_SAVE"
                                    '
                                    .REF_ADD("PARAM_CAT_PRODCAT_ID", SqlDbType.Int, CAT_PRODCAT_ID(i))
                                    .REF_ADD("PARAM_CAT_PRODCAT_DESCRIPTION", SqlDbType.NVarChar, CAT_PRODCAT_DESCRIPTION(i), , 140)
                                    .REF_ADD("PARAM_CAT_PRODCAT_IS_ACTIVE", SqlDbType.TinyInt, CAT_PRODCAT_IS_ACTIVE(i))
                                    '
                                    REF_EXECUTE_NON_QUERY(SQLCMD, Nothing, 0, True, False, False)
                                End With
                            End Using
                        Next

                    Catch ex As Exception
                        ' The error is logged and then rethrown. The caller sees the failure and
                        ' decides what to do with its own connection and transaction.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Sub
            End Class
            '
            Public Class _BASE_PRICING_SCHEME
                '
                Public Shared Sub CUS_SAVE(JSON_OBJECT As String(),
                              Optional SQL_CONNECTION As SqlConnection = Nothing,
                              Optional SQL_TRANSACTION As SqlTransaction = Nothing)
                    '
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection")))
                    '
                    Try
                        '
                        Dim CAT_PRICESCME_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRICESCME_ID")
                        ' This follows the same parallel-array layout as the category import,
                        ' keyed by CAT_PRICESCME_ID, and calls IMP_BASE_PricingScheme_SAVE once
                        ' per row.
                        Dim CAT_PRICESCME_DESCRIPTION() As String = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRICESCME_DESCRIPTION")
                        Dim CAT_PRICESCME_IS_ACTIVE() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRICESCME_IS_ACTIVE")
                        '
                        For i = 0 To CAT_PRICESCME_ID.Length - 1
                            ' The command is created per row on the caller's connection and
                            ' transaction, as in the category import. Rows saved before a failure
                            ' stay pending in the caller's transaction.
                            Using SQLCMD = REF_SET_CONNECTION(, SQL_CONNECTION, SQL_TRANSACTION)
                                With SQLCMD.Parameters
                                    SQLCMD.CommandType = CommandType.StoredProcedure
                                    SQLCMD.CommandText = "IMP_BASE_PricingScheme_SAVE"
                                    '
                                    .REF_ADD("PARAM_CAT_PRICESCME_ID", SqlDbType.Int, CAT_PRICESCME_ID(i))
                                    .REF_ADD("PARAM_CAT_PRICESCME_DESCRIPTION", SqlDbType.NVarChar, CAT_PRICESCME_DESCRIPTION(i), , 140)
                                    .REF_ADD("PARAM_CAT_PRICESCME_IS_ACTIVE", SqlDbType.TinyInt, CAT_PRICESCME_IS_ACTIVE(i))
                                    '
                                    REF_EXECUTE_NON_QUERY(SQLCMD, Nothing, 0, True, False, False)
                                End With
                            End Using
                        Next
                        '
                    Catch ex As Exception
                        ' As with categories, the failure is logged at MODERATE level and then
                        ' rethrown to the caller.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class

            '
            Partial Public Class _BASE_PRODUCT
                '
            End Class
        End Class
    End Class
End Class
