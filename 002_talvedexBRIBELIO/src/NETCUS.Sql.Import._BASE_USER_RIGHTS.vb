' Imports table rows that arrive as arrays of JSON strings by calling one stored procedure per
' row. Each table class's CUS_SAVE pulls one typed array per column by field name and walks them
' in parallel, with the ID array setting the row count. It binds that row's values as input
' parameters and executes the procedure on the connection and transaction the caller passed in.
' _COMMON works differently: it opens its own connection and transaction to run a reset or replace
' procedure, committing on success and rolling back on failure. Any failure inside the try blocks
' is logged at moderate level and then rethrown to the caller.
Imports System.Data.SqlClient
Imports NETLIB.NETCLASS.NETRC
Imports NETLIB.NETCLASS.Toolkit
Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class Import
            Partial Public Class _BASE_USER_RIGHTS
                'CHANGES TABLE: BASE_USER_RIGHTS
                Public Shared Sub CUS_SAVE(JSON_OBJECT() As String,
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing,
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' A transaction whose Connection is Nothing has already been committed or
                    ' rolled back, so no command can be enlisted in it. This check runs before the
                    ' Try, so the exception goes straight to the caller without being logged.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then
                        Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    End If
                    ' Everything from extraction through the last row runs inside this Try, so a
                    ' bad field, a short array or a database error is logged once before it
                    ' propagates.
                    Try
                        ' Each column comes back as its own array, and position i in every array
                        ' belongs to the same row. If a column array is shorter than the ID array,
                        ' indexing throws IndexOutOfRangeException. For example, with 3 IDs but 2
                        ' role IDs, rows 0 and 1 are executed and row 2 fails.
                        Dim _REC_URIGHTS_ID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_URIGHTS_ID")
                        Dim _REC_URIGHTS_REC_UROLE_ID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_URIGHTS_REC_UROLE_ID")
                        Dim _REC_URIGHTS_CAT_MODULE_ID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_URIGHTS_CAT_MODULE_ID")
                        ' The two permission flags are extracted as Byte, so each value fits the
                        ' TinyInt parameters bound below.
                        Dim _REC_URIGHTS_ALLOW_EDIT() As Byte = _JSON.REF_EXTRACT_BYTE_DATASET(JSON_OBJECT, "REC_URIGHTS_ALLOW_EDIT")
                        Dim _REC_URIGHTS_ALLOW_VIEW() As Byte = _JSON.REF_EXTRACT_BYTE_DATASET(JSON_OBJECT, "REC_URIGHTS_ALLOW_VIEW")

                        ' The loop count comes only from the ID array. An empty ID array means no
                        ' procedure is called, and the method returns without error.
                        For i As Integer = 0 To _REC_URIGHTS_ID.Length - 1 Step 1
                            ' A fresh command is built for every row and disposed at End Using.
                            ' The caller's connection and transaction are handed on unchanged, so
                            ' all rows share whatever transaction scope the caller set up.
                            Using _SQL_COMMAND As SqlClient.SqlCommand = SqlHelpers._COMMAND.REF_SET_CONNECTION("",
                                                                                             SQL_CONNECTION,
                                                                                             SQL_TRANSACTION,
                                                                                             Nothing)
                                ' REF_ADD returns the collection, and each call below reassigns
                                ' it. The parameters therefore accumulate on this row's command.
                                Dim _SQL_PARAMETER As SqlClient.SqlParameterCollection = _SQL_COMMAND.Parameters

                                ' With CommandType set to StoredProcedure, CommandText is taken as
                                ' a procedure name rather than SQL text.
                                _SQL_COMMAND.CommandType = CommandType.StoredProcedure
                                _SQL_COMMAND.CommandText = "IMP_BASE_UserRights_SAVE"

                                ' These parameter names are sent to the procedure by name, so they
                                ' must match the names the procedure declares, whatever their
                                ' order.
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_URIGHTS_ID", SqlDbType.Int, _REC_URIGHTS_ID(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_URIGHTS_REC_UROLE_ID", SqlDbType.Int, _REC_URIGHTS_REC_UROLE_ID(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_URIGHTS_CAT_MODULE_ID", SqlDbType.Int, _REC_URIGHTS_CAT_MODULE_ID(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_URIGHTS_ALLOW_EDIT", SqlDbType.TinyInt, _REC_URIGHTS_ALLOW_EDIT(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_URIGHTS_ALLOW_VIEW", SqlDbType.TinyInt, _REC_URIGHTS_ALLOW_VIEW(i), ParameterDirection.Input, -1, -1, -1, True)

                                ' The procedure is run for its side effects only; no result or row
                                ' count from it is used here.
                                SqlHelpers.REF_EXECUTE_NON_QUERY(_SQL_COMMAND, Nothing, 0, True, False, False)
                            End Using
                        Next
                    Catch ex As Exception
                        ' The exception is logged and then rethrown. A caller that owns the
                        ' transaction can then roll back the rows already executed in this loop.
                        Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class
            'START: PEAK-VB6-20220616-8760
            'CHANGES TABLE: BASE_USER_ROLE
            Public Class _BASE_USER_ROLE
                ''' <summary>
                ''' Saves user role rows using the same per-row procedure pattern as the rights
                ''' import, with an ID column and a description column.
                ''' </summary>
                Public Shared Sub CUS_SAVE(JSON_OBJECT() As String,
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing,
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' Same guard as the other CUS_SAVE methods: a finished transaction, whose
                    ' Connection is Nothing, is rejected before any work starts.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then
                        Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    End If
                    Try
                        ' The description array is indexed by the same i as the ID array, so it
                        ' needs at least as many entries as there are IDs.
                        Dim _REC_UROLE_ID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_UROLE_ID")
                        Dim _REC_UROLE_DESCRIPTION() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_UROLE_DESCRIPTION")

                        ' One procedure call per role ID; an empty ID array means nothing is
                        ' saved.
                        For i As Integer = 0 To _REC_UROLE_ID.Length - 1 Step 1
                            Using _SQL_COMMAND As SqlClient.SqlCommand = SqlHelpers._COMMAND.REF_SET_CONNECTION("",
                                                                                             SQL_CONNECTION,
                                                                                             SQL_TRANSACTION,
                                                                                             Nothing)
                                Dim _SQL_PARAMETER As SqlClient.SqlParameterCollection = _SQL_COMMAND.Parameters

                                _SQL_COMMAND.CommandType = CommandType.StoredProcedure
                                _SQL_COMMAND.CommandText = "IMP_BASE_UserRole_SAVE"

                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_UROLE_ID", SqlDbType.Int, _REC_UROLE_ID(i), ParameterDirection.Input, -1, -1, -1, True)
                                ' Role descriptions are bound as NVarChar, so Unicode text is
                                ' passed through unchanged.
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_UROLE_DESCRIPTION", SqlDbType.NVarChar, _REC_UROLE_DESCRIPTION(i), ParameterDirection.Input, 50, -1, -1, True)

                                ' Each row runs as its own command. Whether all rows commit
                                ' together depends on the transaction the caller passed in.
                                SqlHelpers.REF_EXECUTE_NON_QUERY(_SQL_COMMAND, Nothing, 0, True, False, False)
                            End Using
                        Next
                    Catch ex As Exception
                        ' The exception is logged here and rethrown so the caller decides whether
                        ' to roll back.
                        Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class
            'END: PEAK-VB6-20220616-8760
            'CHANGES TABLE: BASE_VENDOR
            Public Class _BASE_VENDOR
                ''' <summary>
                ''' Saves vendor rows. Ten parallel column arrays are read, and all of them are
                ''' indexed by the position of each vendor ID.
                ''' </summary>
                Public Shared Sub CUS_SAVE(JSON_OBJECT() As String,
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing,
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' A transaction that has already ended, shown by a Nothing Connection, is
                    ' rejected before any JSON is read.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then
                        Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    End If
                    Try
                        ' All ten arrays are read before the loop starts, so a missing or
                        ' malformed field fails before any vendor row is sent.
                        Dim _CAT_VENDOR_ID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_VENDOR_ID")
                        Dim _CAT_VENDOR_CODE() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_CODE")
                        Dim _CAT_VENDOR_DESCRIPTION() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_DESCRIPTION")
                        Dim _CAT_VENDOR_ADDRESS() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_ADDRESS")
                        Dim _CAT_VENDOR_WEBSITE() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_WEBSITE")
                        Dim _CAT_VENDOR_MOBILE() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_MOBILE")
                        Dim _CAT_VENDOR_PHONE() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_PHONE")
                        Dim _CAT_VENDOR_EMAIL() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_EMAIL")
                        ' The active flag is read as Integer but bound as TinyInt below. TinyInt
                        ' holds 0 to 255, so values outside that range cannot be stored.
                        Dim _CAT_VENDOR_IS_ACTIVE() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_VENDOR_IS_ACTIVE")
                        Dim _CAT_VENDOR_TIN() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_VENDOR_TIN")

                        ' The vendor ID array alone sets the row count, and every other column
                        ' array must be at least this long.
                        For i As Integer = 0 To _CAT_VENDOR_ID.Length - 1 Step 1
                            ' A new command is created for each vendor and released at End Using,
                            ' while the connection and transaction are reused.
                            Using _SQL_COMMAND As SqlClient.SqlCommand = SqlHelpers._COMMAND.REF_SET_CONNECTION("",
                                                                                             SQL_CONNECTION,
                                                                                             SQL_TRANSACTION,
                                                                                             Nothing)
                                Dim _SQL_PARAMETER As SqlClient.SqlParameterCollection = _SQL_COMMAND.Parameters

                                _SQL_COMMAND.CommandType = CommandType.StoredProcedure
                                ' The procedure name is fixed for every row; only the parameter
                                ' values change between iterations.
                                _SQL_COMMAND.CommandText = "IMP_BASE_Vendor_SAVE"

                                ' The parameters are added in the same column order as the
                                ' extraction above and are matched to the procedure by name.
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_ID", SqlDbType.Int, _CAT_VENDOR_ID(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_CODE", SqlDbType.NVarChar, _CAT_VENDOR_CODE(i), ParameterDirection.Input, 50, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_DESCRIPTION", SqlDbType.NVarChar, _CAT_VENDOR_DESCRIPTION(i), ParameterDirection.Input, 500, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_ADDRESS", SqlDbType.NVarChar, _CAT_VENDOR_ADDRESS(i), ParameterDirection.Input, 50, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_WEBSITE", SqlDbType.NVarChar, _CAT_VENDOR_WEBSITE(i), ParameterDirection.Input, 250, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_MOBILE", SqlDbType.NVarChar, _CAT_VENDOR_MOBILE(i), ParameterDirection.Input, 50, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_PHONE", SqlDbType.NVarChar, _CAT_VENDOR_PHONE(i), ParameterDirection.Input, 50, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_EMAIL", SqlDbType.NVarChar, _CAT_VENDOR_EMAIL(i), ParameterDirection.Input, 50, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_IS_ACTIVE", SqlDbType.TinyInt, _CAT_VENDOR_IS_ACTIVE(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_CAT_VENDOR_TIN", SqlDbType.NVarChar, _CAT_VENDOR_TIN(i), ParameterDirection.Input, 50, -1, -1, True)

                                ' Each vendor is executed immediately, so vendors before a failing
                                ' row have already reached the database when the exception is
                                ' raised.
                                SqlHelpers.REF_EXECUTE_NON_QUERY(_SQL_COMMAND, Nothing, 0, True, False, False)
                            End Using
                        Next
                    Catch ex As Exception
                        ' Logged and rethrown, like the other save methods.
                        Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class

            ''' <summary>
            ''' Holds import-wide operations that run in their own connection and transaction,
            ''' independent of any caller's transaction.
            ''' </summary>
            Public Class _COMMON
                ''' <summary>
                ''' Runs the reset procedure in a transaction of its own, so the reset is either
                ''' fully committed or rolled back.
                ''' </summary>
                Public Shared Sub CUS_TRUNCATE()
                    Try
                        ' The connection is opened here rather than taken as a parameter. The
                        ' reset therefore cannot join a transaction the caller has open.
                        Using _SQL_CONNECTION As SqlClient.SqlConnection = SqlHelpers._CONNECTION.REF_CONNECT("", 0, False, False, False, False)
                            ' The transaction is started on the new connection, and the command
                            ' below is enlisted in it.
                            Using _SQL_TRANSACTION As SqlClient.SqlTransaction = _SQL_CONNECTION.BeginTransaction
                                Try
                                    ' The command is bound to this method's own connection and
                                    ' transaction, not to anything passed in.
                                    Using _SQL_COMMAND As SqlClient.SqlCommand = SqlHelpers._COMMAND.REF_SET_CONNECTION("",
                                                                                                     _SQL_CONNECTION,
                                                                                                     _SQL_TRANSACTION,
                                                                                                     Nothing)
                                        Dim _SQL_PARAMETER As SqlClient.SqlParameterCollection = _SQL_COMMAND.Parameters

                                        _SQL_COMMAND.CommandType = CommandType.StoredProcedure
                                        _SQL_COMMAND.CommandText = "IMP_IMPORT_RESET"

                                        ' The reset procedure takes no parameters.
                                        SqlHelpers.REF_EXECUTE_NON_QUERY(_SQL_COMMAND, Nothing, 0, True, False, False)
                                    End Using
                                    ' Commit runs only after the procedure returns without
                                    ' throwing.
                                    _SQL_TRANSACTION.Commit()
                                Catch ex As Exception
                                    ' Rolling back before rethrowing undoes partial work. The bare
                                    ' Throw passes the same exception on to the outer handler for
                                    ' logging.
                                    _SQL_TRANSACTION.Rollback()
                                    Throw
                                End Try
                            End Using
                        End Using
                    Catch ex As Exception
                        ' This outer handler receives failures from opening the connection,
                        ' beginning the transaction or running the procedure.
                        Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        ' The logged exception is passed on to the caller after being reported.
                        Throw ex
                    End Try
                End Sub
                ''' <summary>
                ''' Runs one of the numbered replace procedures inside a transaction this method
                ''' opens and then commits or rolls back.
                ''' </summary>
                Public Shared Sub CUS_REPLACE(ByVal REPLACE_MODE As Integer)
                    Try
                        ' As in CUS_TRUNCATE, this method owns its connection and transaction,
                        ' separate from any caller's.
                        Using _SQL_CONNECTION As SqlClient.SqlConnection = SqlHelpers._CONNECTION.REF_CONNECT("", 0, False, False, False, False)
                            Using _SQL_TRANSACTION As SqlClient.SqlTransaction = _SQL_CONNECTION.BeginTransaction
                                Try
                                    Using _SQL_COMMAND As SqlClient.SqlCommand = SqlHelpers._COMMAND.REF_SET_CONNECTION("",
                                                                                                     _SQL_CONNECTION,
                                                                                                     _SQL_TRANSACTION,
                                                                                                     Nothing)
                                        ' The parameter collection is fetched but never filled;
                                        ' the replace procedures are called without arguments.
                                        Dim _SQL_PARAMETER As SqlClient.SqlParameterCollection = _SQL_COMMAND.Parameters

                                        _SQL_COMMAND.CommandType = CommandType.StoredProcedure

                                        ' REPLACE_MODE picks the procedure. For example, 2 selects
                                        ' IMP_IMPORT_REPLACE_02, and 1 and 3 select the matching
                                        ' procedures.
                                        If REPLACE_MODE = 1 Then
                                            _SQL_COMMAND.CommandText = "IMP_IMPORT_REPLACE_01"
                                        ElseIf REPLACE_MODE = 2 Then
                                            _SQL_COMMAND.CommandText = "IMP_IMPORT_REPLACE_02"
                                        ElseIf REPLACE_MODE = 3 Then
                                            _SQL_COMMAND.CommandText = "IMP_IMPORT_REPLACE_03"
                                        End If

                                        ' The selected procedure runs inside the transaction
                                        ' opened above.
                                        SqlHelpers.REF_EXECUTE_NON_QUERY(_SQL_COMMAND, Nothing, 0, True, False, False)
                                    End Using
                                    ' The replace is committed only if execution completes without
                                    ' an exception.
                                    _SQL_TRANSACTION.Commit()
                                Catch ex As Exception
                                    ' On failure, the replace is rolled back and the original
                                    ' exception is rethrown, keeping its details for the outer
                                    ' handler.
                                    _SQL_TRANSACTION.Rollback()
                                    Throw
                                End Try
                            End Using
                        End Using
                    Catch ex As Exception
                        ' Logged at moderate level and rethrown.
                        Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class
            'CHANGES TABLE: INV_NEWSTOCK
            Public Class _INV_NEWSTOCK
                ''' <summary>
                ''' Saves new-stock header rows, with per-row values that include a date, a total
                ''' and a vendor reference.
                ''' </summary>
                Public Shared Sub CUS_SAVE(JSON_OBJECT() As String,
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing,
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' Rejects a transaction that has already been committed or rolled back before
                    ' any rows are read.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then
                        Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    End If
                    Try
                        Dim _REC_NEWSTOCK_ID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_NEWSTOCK_ID")
                        Dim _REC_NEWSTOCK_CODE() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_NEWSTOCK_CODE")
                        ' The dates are extracted as DateTime and bound as SqlDbType.DateTime
                        ' below.
                        Dim _REC_NEWSTOCK_DATE() As DateTime = _JSON.REF_EXTRACT_DATETIME_DATASET(JSON_OBJECT, "REC_NEWSTOCK_DATE")
                        ' The totals are extracted as Double but bound as SqlDbType.Decimal, so
                        ' each value is converted to decimal when sent.
                        Dim _REC_NEWSTOCK_TOTAL() As Double = _JSON.REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "REC_NEWSTOCK_TOTAL")
                        Dim _REC_NEWSTOCK_STATUSID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_NEWSTOCK_STATUSID")
                        Dim _REC_NEWSTOCK_REMARKS() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_NEWSTOCK_REMARKS")
                        Dim _REC_NEWSTOCK_CAT_VENDOR_ID() As Integer = _JSON.REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_NEWSTOCK_CAT_VENDOR_ID")
                        Dim _REC_NEWSTOCK_TAG() As String = _JSON.REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_NEWSTOCK_TAG")

                        ' The new-stock ID array sets the row count; the other seven arrays are
                        ' indexed by the same i.
                        For i As Integer = 0 To _REC_NEWSTOCK_ID.Length - 1 Step 1
                            ' A fresh command is created per row, reusing the caller's connection
                            ' and transaction.
                            Using _SQL_COMMAND As SqlClient.SqlCommand = SqlHelpers._COMMAND.REF_SET_CONNECTION("",
                                                                                             SQL_CONNECTION,
                                                                                             SQL_TRANSACTION,
                                                                                             Nothing)
                                Dim _SQL_PARAMETER As SqlClient.SqlParameterCollection = _SQL_COMMAND.Parameters

                                _SQL_COMMAND.CommandType = CommandType.StoredProcedure
                                _SQL_COMMAND.CommandText = "IMP_INV_NewStock_SAVE"

                                ' Each parameter name pairs with the extracted column of the same
                                ' name, and the procedure matches them by name.
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_ID", SqlDbType.Int, _REC_NEWSTOCK_ID(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_CODE", SqlDbType.NVarChar, _REC_NEWSTOCK_CODE(i), ParameterDirection.Input, 50, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_DATE", SqlDbType.DateTime, _REC_NEWSTOCK_DATE(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_TOTAL", SqlDbType.Decimal, _REC_NEWSTOCK_TOTAL(i), ParameterDirection.Input, -1, 18, 2, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_STATUSID", SqlDbType.Int, _REC_NEWSTOCK_STATUSID(i), ParameterDirection.Input, -1, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_REMARKS", SqlDbType.NVarChar, _REC_NEWSTOCK_REMARKS(i), ParameterDirection.Input, 4000, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_CAT_VENDOR_ID", SqlDbType.NVarChar, _REC_NEWSTOCK_CAT_VENDOR_ID(i), ParameterDirection.Input, 250, -1, -1, True)
                                _SQL_PARAMETER = SqlHelpers._PARAM.REF_ADD(_SQL_PARAMETER, "PARAM_REC_NEWSTOCK_TAG", SqlDbType.NVarChar, _REC_NEWSTOCK_TAG(i), ParameterDirection.Input, 250, -1, -1, True)

                                ' Each row is executed before the next is built, so a failure
                                ' leaves earlier rows already sent in the caller's transaction.
                                SqlHelpers.REF_EXECUTE_NON_QUERY(_SQL_COMMAND, Nothing, 0, True, False, False)
                            End Using
                        Next
                    Catch ex As Exception
                        ' Logged and rethrown so the owner of the transaction can decide whether
                        ' to roll back.
                        Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub

            End Class
            'CHANGES TABLE: INV_NEWSTOCK_LINE
            Partial Public Class _INV_NEWSTOCK_LINE

            End Class
        End Class
    End Class
End Class
